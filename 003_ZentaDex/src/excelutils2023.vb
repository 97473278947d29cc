Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Partial Public Class ExcelUtils

    'this deletes text from cell.
    Public Shared Sub exampleDeleteTextFromCell(ByVal docName As String, ByVal sheetName As String, ByVal colName As String, ByVal rowIndex As UInt32)
        ' Open the document for editing.
        Using document As SpreadsheetDocument = SpreadsheetDocument.Open(docName, True)

            ' Sheet names match exactly, case included.
            Dim sheets = document.WorkbookPart.Workbook.GetFirstChild(Of Sheets)().Elements(Of Sheet)().Where(Function(s) s.Name = sheetName.ToString)
            If sheets.Count = 0 Then
                ' The specified worksheet does not exist.
                Return
            End If
            Dim relationshipId = sheets.First().Id.Value
            Dim worksheetPart = CType(document.WorkbookPart.GetPartById(relationshipId), WorksheetPart)
            Dim cell = exampleGetSpreadsheetCell(worksheetPart.Worksheet, colName, rowIndex)

            ' If the cell does not exist, return.
            If cell Is Nothing Then Exit Sub
            ' Only the cell element goes. Its shared string item and its row remain.
            cell.Remove()
            ' Save the new worksheet.
            worksheetPart.Worksheet.Save()
        End Using
    End Sub

    'note second worksheet requires two sharedstring ie 'huhhh' 'huhhh2'
    Public Shared Function exampleInsertText(ByVal docName As String, ByVal text As String)
        ' Open the document for editing.
        Using document As SpreadsheetDocument = SpreadsheetDocument.Open(docName, True)

            Dim shareStringPart As SharedStringTablePart
            If document.WorkbookPart.GetPartsOfType(Of SharedStringTablePart)().Count() > 0 Then
                shareStringPart = document.WorkbookPart.GetPartsOfType(Of SharedStringTablePart)().First()
            Else
                shareStringPart = document.WorkbookPart.AddNewPart(Of SharedStringTablePart)()
            End If

            ' Insert the text into the SharedStringTablePart.
            Dim index = InsertSharedStringItem(text, shareStringPart)

            ' Insert a new worksheet.
            Dim worksheetPart = InsertWorksheet(document.WorkbookPart)

            ' Insert cell "A1" into the new worksheet.
            Dim cell = getInsertCellInWorksheet(1, "A", worksheetPart)

            ' Set the value of cell "A1".
            cell.CellValue = New CellValue(index.ToString)
            ' A1 on the newly inserted sheet gets the shared string's position.
            cell.DataType = New EnumValue(Of CellValues)(CellValues.SharedString)

            ' Save the new worksheet.
            worksheetPart.Worksheet.Save()
            Return 0
        End Using
    End Function

    'This inserts a string into the share string table which could then be used for intsance as a Sheet name or a Cell vallue.  If it exists then that index is returned, otherwise it is inserted.
    ' Given a SharedStringTablePart and a string value, 
    ' see if the string value exists as a child text item
    ' of the SharedStringTablePart. If the value already exists,
    ' just return the index. Otherwise, add the string to the
    ' SharedStringTablePart and return the index.

    Public Shared Function InsertSharedStringItem(ByVal text As String, ByRef shareStringPart As SharedStringTablePart) As Integer

        ' If the part does not contain a SharedStringTable, create one.
        If shareStringPart.SharedStringTable Is Nothing Then
            shareStringPart.SharedStringTable = New SharedStringTable()
        End If
        Dim i As Integer = 0

        ' Iterate through all the items in the SharedStringTable. 
        ' If the text already exists, return its index.
        For Each item In shareStringPart.SharedStringTable.Elements(Of SharedStringItem)()
            ' Items compare by InnerText, so a rich-text item matches on its joined text. The
            ' first match wins.
            If item.InnerText = text Then Return i
            i += 1
        Next

        ' The text does not exist in the part. Create the SharedStringItem.
        shareStringPart.SharedStringTable.AppendChild(New SharedStringItem(New DocumentFormat.OpenXml.Spreadsheet.Text(text)))
        shareStringPart.SharedStringTable.Save()
        ' return the index of the inserted text.
        Return i
    End Function


    'Insert a worksheet into the workbook. This adds a worksheet to the WorksheetPart of the WorkBookpart
    'name if used will set its name there it may not exist.  
    ' Given a workbookPart, insert a new worksheet.
    Public Shared Function InsertWorksheet(ByVal workbookPart As WorkbookPart, Optional newName As String = Nothing) As WorksheetPart
        ' Add a new worksheet part to the workbook.
        Dim newWorksheetPart = workbookPart.AddNewPart(Of WorksheetPart)()
        newWorksheetPart.Worksheet = New Worksheet(New SheetData())
        newWorksheetPart.Worksheet.Save()

        'If a name is specified then ensure that th length is no longer than 31 characters.
        If newName IsNot Nothing Then
            If newName.Length > 31 Then
                ' A name over 31 characters is cut to its first 30. A name of exactly 31 is kept.
                newName = newName.Substring(0, 30)
            End If
        End If
        ' The workbook must already have a Sheets element.
        Dim sheets = workbookPart.Workbook.GetFirstChild(Of Sheets)()
        Dim relationshipId = workbookPart.GetIdOfPart(newWorksheetPart)

        ' Get a unique ID for the new worksheet.
        Dim sheetId As UInteger = 1
        If sheets.Elements(Of Sheet)().Count() > 0 Then
            ' The id is max plus one, not count plus one, so it cannot collide after sheets are
            ' removed. Example: ids 1, 2 and 5 give 6.
            sheetId = (sheets.Elements(Of Sheet)().Select(Function(s) s.SheetId.Value).Max) + 1
        End If

        ' Give the new worksheet a name.
        Dim sheetName As String = "Sheet" + sheetId.ToString
        If newName IsNot Nothing Then
            sheetName = newName
        End If

        ' Append the new worksheet and associate it with the workbook.
        Dim sheet = New Sheet() With {
            .Id = relationshipId,
            .SheetId = sheetId,
            .Name = sheetName
            }
        sheets.Append(sheet)
        newWorksheetPart.Worksheet.Save()
        workbookPart.Workbook.Save()

        sheetId = sheets.Elements(Of Sheet)().Select(Function(s) s.SheetId.Value).Max
        ' Return the worksheetpart
        Return newWorksheetPart
    End Function

    'get Cell Given a column and a row index, return the cell.  create will create a cell if it does not exist.
    'bizarrely creates cell before rowindex cell starts at 1 (heads ups on creating template.)  Used in lots of sub and functions
    ' Return the cell at the given cell reference.
    Public Shared Function getCell(row As Integer, col As Integer, ByRef worksheetPart As WorksheetPart, Optional create As Boolean = True, Optional rowTemplate As Row = Nothing) As Cell
        Dim colIndex = New UInteger
        Dim colName As String
        colIndex = col
        Dim rowIndex As UInteger = row
        ' col is one-based. Example: 28 gives column "AB".
        colName = getIntegerAsColumnName(colIndex)
        Return getInsertCellInWorksheet(rowIndex, colName, worksheetPart, create, rowTemplate)
    End Function

    'gets or inserts a cell based on an index into a worksheet - 1 for first item 2 for second and so on.  create will create a cell if it does not exist.
    ' Given a column name, a row index, and a SheetData, 
    ' return the Cell.
    Public Shared Function getInsertCellInWorksheet(rowIndex As UInteger, columnName As String, ByRef worksheetPart As WorksheetPart, Optional create As Boolean = True, Optional rowtemplate As Row = Nothing) As Cell
        Dim worksheet As Worksheet = worksheetPart.Worksheet
        Dim sheetData As SheetData = worksheet.GetFirstChild(Of SheetData)
        Dim cellReference As String = columnName + rowIndex.ToString()

        ' if the worksheet contains no rows, or if we've reached the end of the rows without finding either the row
        ' or even a row with a higher index than the one we want, then we need to insert the row
        Dim row As Row
        Dim appendMode As Boolean = False
        ' Rows without a RowIndex are never matched.
        If (sheetData.Elements(Of Row).Where(Function(r) r.RowIndex IsNot Nothing AndAlso r.RowIndex.Value = rowIndex).Count() <> 0) Then
            row = sheetData.Elements(Of Row).Where(Function(r) r.RowIndex IsNot Nothing AndAlso r.RowIndex.Value = rowIndex).First()
        Else
            If Not create Then
                Return Nothing
            End If
            If rowtemplate Is Nothing Then
                row = New Row()
            Else
                ' With a template, this call returns the template's own cell for the requested
                ' column, or a cell placed first when the column lies left of every template cell.
                appendMode = True
                row = rowtemplate.Clone
            End If
            ' if the spreadsheet contains rows already (just not the one we want to insert), then find the row with the next lowest index.
            Dim refRow As Row = Nothing
            If sheetData.Elements(Of Row).Where(Function(r) r.RowIndex IsNot Nothing AndAlso r.RowIndex.Value < rowIndex).Count() > 0 Then
                refRow = sheetData.Elements(Of Row).Where(Function(r) r.RowIndex IsNot Nothing AndAlso r.RowIndex.Value < rowIndex).Last()
            End If
            row.RowIndex = rowIndex
            For Each cellxx In row.Elements(Of Cell)
                Dim newCellReference = getColumnName(cellxx) & rowIndex
                cellxx.CellReference = newCellReference
                cellxx.CellValue = Nothing
            Next
            If refRow IsNot Nothing Then
                ' if we have a reference row, insert the new row after it
                ' SheetData rows must stay in ascending RowIndex order. Inserting after the
                ' highest lower row keeps that order. Example: with rows 2, 4 and 9, row 6 goes in
                ' after row 4.
                sheetData.InsertAfter(row, refRow)
            Else
                ' otherwise insert the new row at the start.
                ' With no lower row, the new row goes first in SheetData.
                sheetData.InsertAt(row, 0)
            End If
            worksheet.Save()

        End If

        ' at this point, we know row will be set to a valid Row instance - either the new row
        ' or a previously existing one.
        ' Next, we repeat the same search process on the row.
        Dim columnIndex As UInteger = getColumnNameAsInteger(columnName)
        Dim prevCellLoop As Cell
        Dim prevCellPass2 As Cell
        Do
            ' Every cell in the row must carry a CellReference. The match is exact text, so "a1"
            ' does not match "A1".
            If row.Elements(Of Cell).Where(Function(c) c.CellReference.Value = columnName & rowIndex.ToString).Count > 0 Then
                Return row.Elements(Of Cell).Where(Function(d) d.CellReference = cellReference).First
            End If
            If Not create Then
                Return Nothing
            End If
            prevCellLoop = Nothing
            prevCellPass2 = Nothing

            For Each cell In row.Elements(Of Cell)
                ' Cells are assumed to be in column order. The scan keeps the last cell whose
                ' column is not past the target, so the new cell goes straight after it. Example:
                ' with cells A5, C5 and F5, target D5 goes in after C5.
                If getCellColumnIndex(cell) > columnIndex Then
                    Exit For
                Else
                    prevCellLoop = cell
                    prevCellPass2 = cell
                End If
            Next

            If prevCellLoop IsNot Nothing Then
                Exit Do
            End If
            ' no cell before this column - insert the cell and search again
            Dim startCell As Cell = New Cell() With {
                .CellReference = cellReference
            }
            ' With no cell at or before the target column, either because the row is empty or
            ' because every cell lies further right, InsertAfter with Nothing puts the target cell
            ' first in the row. The loop then runs once more and returns that cell by its
            ' reference, so it runs at most twice.
            row.InsertAfter(startCell, prevCellPass2)
            worksheet.Save()
        Loop

        If Not appendMode Then
            Dim newCell As Cell = New Cell() With {
                .CellReference = cellReference
            }
            If prevCellLoop IsNot Nothing Then
                row.InsertAfter(newCell, prevCellLoop)
            Else
                row.InsertBefore(newCell, prevCellPass2)
            End If
            worksheet.Save()
            Return newCell
        End If
        ' Reached only for a row just cloned from rowtemplate when the target column is not among
        ' its cells and is not left of all of them. Callers then get Nothing.
        Return Nothing
    End Function

    ' Insert a row into the sheet, at row rowIndex in worksheetPart.  The row will be a copy of rowtoCopy with all values and cell reference values set to correct cell nos. based on rowIndex
    'insert into a sheet row rowIndex a copy of the row specified.  Useful for placing in a copy of a row format or generating template for multiple copies.
    Public Shared Function getInsertRowInWorksheet(rowIndex As UInteger, ByRef worksheetPart As WorksheetPart, Optional create As Boolean = True, Optional cellCnt As Integer = 1, Optional rowToCopy As Row = Nothing,
        Optional clearData As Boolean = True) As Row
        Dim theRow As Row
        ' Given a  index and a SheetData, 
        ' return the Row.  If the Row does not 
        ' exist, create it.
        ' Get the SheetData from the worksheet.
        Dim sheetData As SheetData = worksheetPart.Worksheet.GetFirstChild(Of SheetData)

        ' Starting at the top of the worksheet, check the row
        ' indexes of each row until we find the one we want.
        Dim row As Row
        If sheetData.Elements(Of Row).Where(Function(r) r.RowIndex IsNot Nothing AndAlso r.RowIndex.Value = rowIndex).Count() <> 0 Then
            row = sheetData.Elements(Of Row).Where(Function(r) r.RowIndex IsNot Nothing AndAlso r.RowIndex.Value = rowIndex).First()
            ' The search for the row at the index is over...now if not found insert it
        Else
            'the row is not found.
            If Not create Then
                ' With create False, a missing row gives Nothing and the sheet is left unchanged.
                Return Nothing
            End If
            If rowToCopy Is Nothing Then
                row = New Row()
            Else
                row = rowToCopy.CloneNode(True)
                For Each cell In row.Elements(Of Cell)
                    ' Example: copying a row with cells B7 and C7 to rowIndex 12 gives B12 and
                    ' C12.
                    Dim newCellReference = getColumnName(cell) & (rowIndex)
                    cell.CellReference = newCellReference
                    If clearData Then
                        ' Only CellValue is cleared. CellFormula, StyleIndex and DataType come
                        ' across from rowToCopy.
                        cell.CellValue = Nothing
                    End If
                Next
            End If
            row.RowIndex = rowIndex

            Dim refRow As Row = Nothing
            If sheetData.Elements(Of Row).Where(Function(r) r.RowIndex IsNot Nothing AndAlso r.RowIndex.Value <= rowIndex).Count() > 0 Then
                refRow = sheetData.Elements(Of Row).Where(Function(r) r.RowIndex IsNot Nothing AndAlso r.RowIndex.Value <= rowIndex).Last()
            End If
            ' refRow is Nothing when no lower row exists, and InsertAfter with Nothing puts the
            ' row first, so ascending order holds either way. The <= test only finds lower rows,
            ' since an equal row was already returned above.
            sheetData.InsertAfter(row, refRow)
            worksheetPart.Worksheet.Save()
        End If

        theRow = row
        Return theRow
    End Function

    'create a row template out of the rowToCopy.
    'this is useful where a template row has been prepared say at end of table and we want just to append it to the worksheet.
    Public Shared Function copyInsertRowtoWorksheetEnd(rowToCopy As Row, ByRef worksheetPart As WorksheetPart, Optional lastRow As UInteger = 0) As Row
        ' Get the SheetData from the worksheet.
        Dim sheetData As SheetData = worksheetPart.Worksheet.GetFirstChild(Of SheetData)
        Dim insertrow As UInteger
        If lastRow = 0 Then
            ' The sheet must already hold at least one row, because Last throws on an empty
            ' SheetData.
            lastRow = CType(sheetData.Descendants(Of Row).Last.RowIndex, UInteger)
        Else
            Dim lastdetntry As UInteger = sheetData.Descendants(Of Row).Last.RowIndex
            If lastdetntry > lastRow Then
                'delete all rows below
                For Each rowBelow In sheetData.Elements(Of Row).Where(Function(r) r.RowIndex IsNot Nothing AndAlso r.RowIndex.Value > lastRow).ToList
                    rowBelow.Remove()
                Next

            End If
        End If

        insertrow = lastRow + 1
        Dim prevrow As Row


        If rowToCopy Is Nothing Then
            Return Nothing
        End If
        Dim row As Row
        ' The copy keeps the template's values, formulas and styles. Only RowIndex and the cell
        ' references change.
        row = CType(rowToCopy.CloneNode(True), Row)
        row.RowIndex = insertrow

        For Each cellxx In row.Elements(Of Cell)
            Dim newCellReference = getColumnName(cellxx) & (insertrow)
            cellxx.CellReference = newCellReference
        Next

        prevrow = sheetData.Elements(Of Row).Last
        ' The copy always goes after the last row element, with RowIndex lastRow + 1.
        sheetData.InsertAfter(row, prevrow)
        worksheetPart.Worksheet.Save()
        Return row

    End Function

    'delete a sheet - get id from following function.
    Public Shared Function listRowIndexes(sheetdata As SheetData)
        Dim rws = sheetdata.Descendants(Of Row)().ToList()

        Dim treeitems As SortedList
        treeitems = New SortedList
        For Each rowxx In rws
            Dim idstr As String = rowxx.RowIndex.Value.ToString
            If Not treeitems.ContainsKey(idstr) Then
                treeitems.Add(idstr, idstr)
            End If
        Next

    End Function

    Public Shared Function InsertWorksheetCopy(ByRef mySpreadsheet As SpreadsheetDocument, ByRef workbookPart As WorkbookPart, ByRef wspart As WorksheetPart, clonedsheetname As String) As WorksheetPart
        ' Create a part in a new Spreadsheet based on an old. This will enable a worksheet to be copied to a new one albeit there may be some loss of data where the inclusion of one part only brings in other related parts and leave out formulae referring to other sheets for instance.
        ' Spreadsheetd Document class represents an entire workbook file.
        Dim mst = New IO.MemoryStream
        Dim tempxl As SpreadsheetDocument = SpreadsheetDocument.Create(mst, mySpreadsheet.DocumentType)
        Dim templateworkbookPart = tempxl.AddWorkbookPart
        ' AddPart with a part from another package copies it together with its related parts.
        ' Passing through the temporary in-memory package is what makes clonedws a separate copy
        ' rather than a second relationship to wspart.
        Dim templateworksheetPart As WorksheetPart = templateworkbookPart.AddPart(Of WorksheetPart)(wspart)
        Dim clonedws = workbookPart.AddPart(Of WorksheetPart)(templateworksheetPart)
        Dim tablescount = wspart.GetPartsCountOfType(Of TableDefinitionPart)()
        If tablescount <> 0 Then
            ' Table ids and names must be unique within a workbook, so the copied tables are
            ' renumbered and renamed.
            ExcelUtils.FixupTableParts(clonedws, tablescount)
        End If
        ' This removes the views from wspart, the source sheet, after the copy has been taken.
        ExcelUtils.CleanView(wspart)

        ' Get the sheets element of the cloned part
        Dim sheetsElement = workbookPart.Workbook.GetFirstChild(Of Sheets)
        ' Create the object sheet with id, sheetId and name properties
        Dim sheet = New Sheet()
        sheet.Name = clonedsheetname
        sheet.Id = workbookPart.GetIdOfPart(clonedws)
        ' Get the maximum SheetId number
        Dim maximumSheetId As Integer = 0
        ' Every child of Sheets must be a Sheet, or the cast throws. Example: ids 1, 2 and 5 give
        ' the copy id 6.
        For Each element As OpenXmlElement In sheetsElement
            Dim tempsheet = CType(element, Sheet)
            If maximumSheetId < tempsheet.SheetId.Value Then
                maximumSheetId = CInt(tempsheet.SheetId.Value)
            End If
        Next
        ' Set the sheetId
        sheet.SheetId = CUInt(maximumSheetId) + 1
        ' Put the new sheet at the beginning of the workbook
        sheetsElement.InsertAt(Of Sheet)(sheet, 0)
        ' Save all workbook
        workbookPart.Workbook.Save()

        Return clonedws
    End Function

    ' Remove SheetView
    Public Shared Sub CleanView(worksheetPart As WorksheetPart)
        Dim sheetViews As SheetViews = worksheetPart.Worksheet.GetFirstChild(Of SheetViews)()
        If sheetViews IsNot Nothing Then
            sheetViews.Remove()
            worksheetPart.Worksheet.Save()
        End If
    End Sub 'CleanView

    ' Change the TableDefinitionPart Id, DisplayName and Name
    Private Shared Sub FixupTableParts(worksheetPart As WorksheetPart, numTableDefParts As Integer)
        ' Tables on the copy become ids 1, 2 and so on, named CopiedTable1, CopiedTable2 and so
        ' on, in the order TableDefinitionParts yields them.
        Dim tableId As Integer = 0
        For Each tableDefPart In worksheetPart.TableDefinitionParts
            tableId += 1
            tableDefPart.Table.Id = CUInt(tableId)
            tableDefPart.Table.DisplayName = "CopiedTable" & tableId
            tableDefPart.Table.Name = "CopiedTable" & tableId
            tableDefPart.Table.Save()
        Next
    End Sub 'FixupTableParts


    'This gets a list containing the rows with merged cells in, the list is in order of the row indexes.
    ' Get a list of the rows that contain Merge cells -so they can be not resized....
    Public Shared Function getRowsWithMergedCells(ByVal wspart As WorksheetPart) As List(Of UInteger)
        Dim mergedcells = wspart.Worksheet.Descendants(Of MergeCell)().ToList()
        Dim rowsmerged = New List(Of UInteger)
        Dim minRow As UInteger
        Dim maxrow As UInteger
        For Each cell In mergedcells
            Dim range = cell.Reference.Value.ToString
            ' Each reference must be a range with a colon. A single-cell reference such as "B3"
            ' has no second part and throws. Example: "B3:D5" adds rows 3, 4 and 5.
            Dim cellsdim = range.Split(":"c)
            minRow = getCellRowIndex(cellsdim(0))
            maxrow = getCellRowIndex(cellsdim(1))
            'add list
            For i As UInteger = minRow To maxrow
                ' Each row is listed once, in the order the merges are met.
                If Not rowsmerged.Contains(i) Then
                    rowsmerged.Add(i)
                End If
            Next
        Next
        Return rowsmerged
    End Function

    Public Shared Function getindexedcols() As List(Of String)
        ' Lines come back in file order. colorMatch values index into this list.
        Return ZentaDex.Utils.textFileReadLines(ZentaDex.Command.arData & "indexedcols.txt", False).ToList
    End Function

    '************************************ FORMATTING CODE SECTION *************************************************
    ' return a fill solid Color from the input color integer array RGB
    Public Shared Function generateFillofSolidColor(ByVal col() As Integer) As Fill
        Dim fill As Fill = New Fill()

        ' pattern will be solid color with background color as it
        ' must be populated for the interface.
        Dim pattern As PatternFill = generatePatternFill(col)
        fill.AppendChild(pattern)
        Return fill
    End Function

    ' return a fill solid Color from the input color html string variable
    Public Shared Function generateFillofSolidColor(ByVal colVal As String) As Fill
        Dim fill As Fill = New Fill()

        ' pattern will be solid color with background color as it
        ' must be populated for the interface.
        Dim pattern As PatternFill = generatePatternFill(colVal)
        fill.AppendChild(pattern)

        Return fill
    End Function

    'New Code - using cellformats to set Cell cff. rather than treating cells as has own unique styles and non shared.
    ''' <summary>
    ''' This function merges attributes of styleFormat into a copy of baseFormat and returns the id of a matching cell format in the ss Stylesheet. If no matching format is found the merged format is added and its new id returned.
    ''' </summary>
    ''' <param name="baseFormat">This is the format to copy from that is starting point for the merge</param>
    ''' <param name="styleFormat">The format to copy from and merge attributes into baseformat</param>
    ''' <param name="ss">The stylesheet which contains the cell formats</param>
    ''' <param name="mrgfill">Whether to merge fill attributes</param>
    ''' <param name="mrgnum">Whether to merge number attributes</param>
    ''' <param name="mrgAlignment">Whether to merge alignment attributes</param>
    ''' <param name="mrgFont">Whether to merge fill font attributes</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function mergeCellFormatsNew(ByVal baseFormat As CellFormat, ByVal styleFormat As CellFormat, ByRef ss As Stylesheet, Optional mrgfill As Boolean = False, Optional mrgnum As Boolean = False, _
                                                  Optional mrgAlignment As Boolean = False, Optional mrgFont As Boolean = False) As UInt32Value
        Dim newcellFormat As CellFormat
        Dim newAlignment As Alignment = Nothing
        If baseFormat IsNot Nothing Then
            If baseFormat.Alignment IsNot Nothing Then
                ' Only Horizontal, TextRotation and WrapText are carried over from the base
                ' alignment. BorderId is not copied into the new format at all.
                newAlignment = New Alignment With {.Horizontal = baseFormat.Alignment.Horizontal,
                                                    .TextRotation = baseFormat.Alignment.TextRotation, .WrapText = baseFormat.Alignment.WrapText}

                newcellFormat = New CellFormat With {
                .ApplyFill = baseFormat.ApplyFill,
                .FillId = baseFormat.FillId,
                .ApplyNumberFormat = baseFormat.ApplyNumberFormat,
                .NumberFormatId = baseFormat.NumberFormatId,
                .ApplyFont = baseFormat.ApplyFont,
                .FontId = baseFormat.FontId,
                .Alignment = newAlignment,
                .ApplyAlignment = baseFormat.ApplyAlignment}
            Else
                newcellFormat = New CellFormat With {
               .ApplyFill = baseFormat.ApplyFill,
               .FillId = baseFormat.FillId,
               .ApplyNumberFormat = baseFormat.ApplyNumberFormat,
               .NumberFormatId = baseFormat.NumberFormatId,
               .ApplyFont = baseFormat.ApplyFont,
               .FontId = baseFormat.FontId}
            End If
        Else
            newcellFormat = New CellFormat()
        End If
        ' With a merge flag set, a styleFormat lacking that attribute clears it from the result
        ' instead of keeping the base value.
        If mrgnum Then
            If styleFormat IsNot Nothing AndAlso styleFormat.NumberFormatId IsNot Nothing Then
                newcellFormat.ApplyNumberFormat = True
                newcellFormat.NumberFormatId = styleFormat.NumberFormatId
            Else
                newcellFormat.ApplyNumberFormat = False
                newcellFormat.NumberFormatId = Nothing
            End If
        End If
        If mrgfill Then
            If styleFormat IsNot Nothing AndAlso styleFormat.FillId IsNot Nothing Then
                newcellFormat.FillId = styleFormat.FillId
                newcellFormat.ApplyFill = True
            Else
                newcellFormat.FillId = Nothing
                newcellFormat.ApplyFill = False
            End If
        End If
        If mrgAlignment Then
            If styleFormat IsNot Nothing AndAlso styleFormat.Alignment IsNot Nothing Then
                newAlignment = New Alignment With {
            .Horizontal = styleFormat.Alignment.Horizontal,
            .TextRotation = styleFormat.Alignment.TextRotation,
            .WrapText = styleFormat.Alignment.WrapText
            }
                newcellFormat.Alignment = newAlignment
                newcellFormat.ApplyAlignment = True
            Else
                newcellFormat.Alignment = Nothing
                newcellFormat.ApplyAlignment = False
            End If
        End If
        If mrgFont Then
            If styleFormat IsNot Nothing AndAlso styleFormat.FontId IsNot Nothing Then
                newcellFormat.FontId = styleFormat.FontId
                newcellFormat.ApplyFont = True
            Else
                newcellFormat.FontId = Nothing
                ' Without a style font, FontId ends as 0 and ApplyFont is cleared.
                newcellFormat.FontId = 0
                newcellFormat.ApplyFont = False
            End If
        End If
        Dim matchedFormat As CellFormat = Nothing
        ' The search ignores font and border, so a matched format is reused only when its font
        ' and alignment also equal the merged ones.
        Dim cellfrmtid = getCEllFormatID(newcellFormat, ss, matchedFormat, True)
        If Not (cellfrmtid Is Nothing) AndAlso sameFontAndAlignment(matchedFormat, newcellFormat) Then
            Return cellfrmtid
        End If
        ' FormatId is set to the position the format is about to take. Example: Count 5 gives
        ' FormatId 5, the format goes in at position 5, Count becomes 6, and 5 is returned. Count
        ' must match the number of child formats.
        newcellFormat.FormatId = ss.CellFormats.Count.Value
        ss.CellFormats.AppendChild(newcellFormat)
        ss.CellFormats.Count.Value += 1
        Dim retctidx As UInt32Value = CUInt(ss.CellFormats.Count.Value - 1)
        ss.Save()
        Return retctidx
    End Function

    Private Shared Function sameFontAndAlignment(a As CellFormat, b As CellFormat) As Boolean
        Dim fontA As String = If(a.FontId Is Nothing, "", a.FontId.InnerText)
        Dim fontB As String = If(b.FontId Is Nothing, "", b.FontId.InnerText)
        Dim alignA As String = If(a.Alignment Is Nothing, "", a.Alignment.OuterXml)
        Dim alignB As String = If(b.Alignment Is Nothing, "", b.Alignment.OuterXml)
        Return fontA = fontB AndAlso alignA = alignB
    End Function

    Public Shared Function setCellFormatIDValues(ss As Stylesheet)
        ' Renumbers every FormatId to its position, 0 to n − 1. Any FormatId already in the
        ' workbook is overwritten.
        Dim allcellformats As List(Of CellFormat) = ss.CellFormats.Descendants(Of CellFormat)().ToList
        Dim index As UInt32
        index = 0
        For Each cellformatxx In allcellformats
            cellformatxx.FormatId = New UInt32Value(index)
            index += 1
        Next
        ss.Save()
    End Function

    ''' <summary>
    ''' This function returns the position in CellFormats of the first matching format from the ss Stylesheet using refCF - the Cell Format reference passed to it. It returns Nothing if not found; optionally the matching cell format is returned in retCelFormat.
    ''' </summary>
    ''' <param name="refCF">The format to be searched for.  the attributes of this format will be used to find a format which has the same attributes.  If Font or border or other such attributes are not in the refcf format then these will be ignored this is particularly useful for terse format comparisons</param>
    ''' <param name="ss">The stylesheet which contains the cell formats</param>
    ''' <param name="retCelFormat">If retrieved the matching cell format.</param>
    ''' <param name="ignoreFontandBorder">True to find Format based on immediate attributes.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getCEllFormatID(ByVal refCF As CellFormat, ByVal ss As Stylesheet, Optional ByRef retCelFormat As CellFormat = Nothing, Optional ByVal ignoreFontandBorder As Boolean = False) As UInt32Value
        If refCF Is Nothing Then Return Nothing
        Dim efficientsearchCF = ss.CellFormats.Descendants(Of CellFormat)().ToList
        Dim i = 0
        For Each cf In efficientsearchCF
            i += 1
            ' AndAlso binds tighter than OrElse here. The fill test passes when both ApplyFill are
            ' Nothing, and FillId is then not compared at all. Otherwise both must be present and
            ' equal, and the candidate's FillId must be Nothing or equal.
            If (cf.ApplyFill Is Nothing And refCF.ApplyFill Is Nothing) OrElse ((Not (cf.ApplyFill Is Nothing)) AndAlso (Not (refCF.ApplyFill Is Nothing)) _
                     AndAlso cf.ApplyFill.Equals(refCF.ApplyFill)) AndAlso ((cf.FillId Is Nothing) OrElse (cf.FillId.Equals(refCF.FillId))) Then

                ' Number format rule: both flags Nothing passes and only one present fails. Both
                ' present must be equal. A candidate NumberFormatId, when set, must equal refCF's,
                ' so refCF must then carry one.
                If Not ((cf.ApplyNumberFormat Is Nothing And refCF.ApplyNumberFormat Is Nothing)) Then
                    If Not ((cf.ApplyNumberFormat Is Nothing) OrElse (refCF.ApplyNumberFormat Is Nothing)) Then
                        If (Not cf.ApplyNumberFormat.Value.Equals(refCF.ApplyNumberFormat.Value)) Then
                            Continue For
                        ElseIf (cf.NumberFormatId Is Nothing) OrElse (cf.NumberFormatId.Value.Equals(refCF.NumberFormatId.Value)) Then
                            'OK
                        Else
                            Continue For
                        End If
                    Else
                        Continue For
                    End If
                End If
                ' Font and border follow the same rule as the number format. Alignment is never
                ' compared, so formats differing only in alignment count as the same.
                If Not ignoreFontandBorder Then
                    If Not ((cf.ApplyFont Is Nothing And refCF.ApplyFont Is Nothing)) Then
                        If Not ((cf.ApplyFont Is Nothing) OrElse (refCF.ApplyFont Is Nothing)) Then
                            If Not cf.ApplyFont.Value.Equals(refCF.ApplyFont.Value) Then
                                Continue For
                            ElseIf cf.FontId Is Nothing OrElse cf.FontId.Value.Equals(refCF.FontId.Value) Then
                                'OK
                            Else
                                Continue For
                            End If
                        Else
                            Continue For
                        End If
                    End If
                    If Not ((cf.ApplyBorder Is Nothing) And (refCF.ApplyBorder Is Nothing)) Then
                        If Not ((cf.ApplyBorder Is Nothing) OrElse (refCF.ApplyBorder Is Nothing)) Then
                            If Not cf.ApplyBorder.Value.Equals(refCF.ApplyBorder.Value) Then
                                Continue For
                            ElseIf cf.BorderId Is Nothing OrElse cf.BorderId.Value.Equals(refCF.BorderId.Value) Then
                                'OK
                            Else
                                Continue For
                            End If
                        Else
                            Continue For
                        End If
                    End If
                End If
                retCelFormat = cf
                ' Returns the first match's position in CellFormats, which is the index cells use.
                Return New UInt32Value(CUInt(i - 1))
            End If

        Next
        Return Nothing
    End Function


    ' Return the CellFOrmat for the cell given the StyleSHeet object of the workbook.  Returns nothing if no style info assigned to the cell.
    Public Shared Function getCEllFormat(ByVal cell As Cell, ByVal ss As Stylesheet) As CellFormat
        If cell.StyleIndex Is Nothing Then Return Nothing
        Dim cellFormats = ss.CellFormats.Descendants(Of CellFormat).ToList
        If cellFormats.Count > 0 Then
            ' StyleIndex is a position in CellFormats, so a value past the end throws.
            Return cellFormats.ElementAt(CInt(cell.StyleIndex.Value))
        Else
            Return Nothing
        End If
    End Function

    ' Get or Create CellFormatID.
    '*******************************************************************************************
    ' Return the index of a CellFormat whose Fill is a solid color
    ' matching the color html string colVal.
    ' If a matching Solid Fill or CellFormat does not exist, create one,
    ' add it to the Stylesheet, and then return its index.
    Public Shared Function getCreateCellFormatID(ss As Stylesheet, colVal As String, Optional asText As Boolean = False, Optional numberFormatID As UInt32 = 0) As UInt32Value
        ' Do the Stylesheet already contain a Fill that is solid
        ' and has the same foreground color as the col color?

        Dim fillid As UInt32Value = getFillIDofSolidColorFill(ss, colVal)
        If fillid Is Nothing Then
            Return generateSolidFilledCellFormat(colVal, ss, asText, numberFormatID)
        End If
        ' Return the index of the cell format that has a fill that matches

        For i As Integer = 0 To ss.CellFormats.Count.Value - 1
            Dim cellFormat As CellFormat = CType(ss.CellFormats.ElementAt(i), CellFormat)
            If Not cellFormat.ApplyFill Is Nothing Then
                If (cellFormat.FillId.Value.Equals(fillid.Value)) Then
                    If asText Then
                        ' With asText, only a format that has ApplyNumberFormat present and number
                        ' format &H31 is accepted.
                        If Not (cellFormat.ApplyNumberFormat Is Nothing) AndAlso (cellFormat.NumberFormatId.Value = &H31) Then
                            Return New UInt32Value(CUInt(i))
                        End If
                    Else
                        Return New UInt32Value(CUInt(i))
                    End If
                End If
            End If
        Next
        ' The found fill is reused.
        Return generateSolidFilledCellFormat(colVal, ss, fillid, numberFormatID, asText)
    End Function

    ' Generate a CellFormat based on color and create the fill in the same process. Return the index of this CellFormat in the CellFormats.
    Public Shared Function generateSolidFilledCellFormat(colVal As String, ByRef ss As Stylesheet, Optional asText As Boolean = False, Optional numberFormatID As UInt32 = 0) As UInt32Value

        ' FillId is the new fill's position, which is Count − 1 after the increment. Example: 3
        ' fills gives the new fill position 3, Count 4 and FillId 3. Fills and CellFormats must
        ' both carry Count.
        Dim fillcount As UInt32Value = ss.Fills.Count

        ss.Fills.AppendChild(generateFillofSolidColor(colVal))
        Dim cellFormat As CellFormat
        ss.Fills.Count.Value += 1
        fillcount.Value = ss.Fills.Count
        ' FormatId is 0 here. The returned position is the usable index.
        cellFormat = New CellFormat() With {
        .NumberFormatId = numberFormatID,
        .FontId = 0,
        .BorderId = 0,
        .FormatId = 0,
        .ApplyFill = True,
        .FillId = CUInt(fillcount.Value - 1)
        }

        If asText Then
            cellFormat.NumberFormatId = &H31
            cellFormat.ApplyNumberFormat = True
        End If
        ss.CellFormats.AppendChild(cellFormat)
        ss.CellFormats.Count.Value += 1
        Dim retctidx As UInt32Value = CUInt(ss.CellFormats.Count.Value - 1)
        ss.Save()
        Return retctidx
    End Function

    Public Shared Function generateSolidFilledCellFormat(colVal As String, ByRef ss As Stylesheet, fillId As UInt32Value, Optional numberFormatID As UInt32 = 0, Optional asText As Boolean = False) As UInt32Value
        Dim cellFormat As CellFormat
        cellFormat = New CellFormat() With {
        .NumberFormatId = numberFormatID,
        .FontId = 0,
        .BorderId = 0,
        .FormatId = 0,
        .ApplyFill = True,
        .FillId = fillId.Value
        }

        If asText Then
            cellFormat.NumberFormatId = &H31
            cellFormat.ApplyNumberFormat = True
        End If
        ss.CellFormats.AppendChild(cellFormat)
        ' Example: CellFormats Count 7 gives the new format position 7 and returns 7.
        ss.CellFormats.Count.Value += 1
        Dim retctidx As UInt32Value = CUInt(ss.CellFormats.Count.Value - 1)
        ss.Save()
        Return retctidx
    End Function

    'returns the fill id because the cell id is likely to be different - or there might not be one.
    ' Return the index of the Fill that is a solid color that
    ' matches the color html string passed to it. Return null if not found.
    ' col is a standard hex format string such as .Net uses FF00FF if not found return null
    Public Shared Function getFillIDofSolidColorFill(ByRef ss As Stylesheet, col As String) As UInt32Value

        For i As Integer = 0 To ss.Fills.Count.Value - 1

            ' Every fill must have a PatternFill with a PatternType. A fill without one throws
            ' here.
            Dim patternFill As PatternFill = CType(ss.Fills.ElementAt(i), Fill).PatternFill
            ' Does the Fill use a solid pattern?
            If patternFill.PatternType.Value.Equals(PatternValues.Solid) Then
                ' If fill is a solid fill, check the foreground color.
                Dim foreground As ForegroundColor = patternFill.ForegroundColor
                If Not foreground Is Nothing AndAlso Not foreground.Rgb Is Nothing Then
                    ' Compare the color passed in col with its solidFill.SolidColor ColorHTML
                    If foreground.Rgb.Value.Equals(col) Then Return New UInt32Value(CUInt(i))
                End If
            End If
        Next
        ' Fill does not exist, it should be added to stylesheet etc., 
        Return Nothing
    End Function

    ' Generate PatternFill format for the input integer array col
    ' This does not handle patterns but only uses solid fill.
    Public Shared Function generatePatternFill(col() As Integer) As PatternFill

        ' RGB2HTMLColor gives six upper-case hex digits, which are lower-cased here. Example:
        ' {215, 85, 165} becomes "d755a5".
        Dim patternFill As PatternFill = New PatternFill() With {
            .PatternType = PatternValues.Solid,
            .BackgroundColor = New BackgroundColor() With {
                .Indexed = 0
            },
            .ForegroundColor = New ForegroundColor() With {
                .Rgb = RGB2HTMLColor(col).ToLower()
            }
        }
        Return patternFill
    End Function

    Public Shared Function generatePatternFill(colVal As String) As PatternFill

        Dim patternFill As PatternFill = New PatternFill() With {
            .PatternType = PatternValues.Solid,
            .BackgroundColor = New BackgroundColor() With {
                .Indexed = 0
            },
            .ForegroundColor = New ForegroundColor() With {
                .Rgb = colVal.ToLower()
            }
        }
        Return patternFill
    End Function
    Public Shared Function listStyleSheetsJunk(ByVal wbpart As WorkbookPart)
        Dim ssheets = wbpart.WorkbookStylesPart.Stylesheet.Descendants(Of Spreadsheet.Stylesheet)

        ' Display the Text property of each object
        For Each dellold In ssheets.FirstOrDefault.ChildElements
            Dim sheetel As Stylesheet = CType(dellold, Stylesheet)
        Next

    End Function
    Public Shared Function listStyleSheetDetails(ByVal wbpart As WorkbookPart)
        Dim ss As Stylesheet = wbpart.WorkbookStylesPart.Stylesheet
        Dim i As Integer = 0
        For Each dellold In ss.CellFormats
            Dim cformat As CellFormat = CType(dellold, CellFormat)
            If Not cformat.ApplyFill Is Nothing Then
                Debug.Print("FillID for CELLFORMAT: " & i & ", " & cformat.FillId.ToString)
            End If
            If Not cformat.ApplyFont Is Nothing Then
                Debug.Print("FontID for CELLFORMAT: " & i & ", " & cformat.FontId.ToString)
            End If
            i += 1
        Next
        i = 0
        For Each dellold In ss.Fills
            Dim sheetel As Fill = CType(dellold, Fill)
            Try
                Dim pattfill = sheetel.PatternFill
                If Not pattfill Is Nothing Then
                    Debug.Print("-- Pattern Type: " & pattfill.PatternType.Value.ToString)
                    If Not pattfill.ForegroundColor Is Nothing Then
                        Debug.Print("--- ForeColor Color:")
                        If Not pattfill.ForegroundColor.Rgb Is Nothing Then
                            htmlHex2RGB(pattfill.ForegroundColor.Rgb)
                        End If
                    End If
                    If Not pattfill.BackgroundColor Is Nothing Then
                        Debug.Print("--- BackColor Color:")
                        If Not pattfill.BackgroundColor.Rgb Is Nothing Then
                            htmlHex2RGB(pattfill.BackgroundColor.Rgb)
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
            i += 1
        Next
        i = 0
        For Each dellold In ss.CellStyles
            Dim sheetel As CellStyle = CType(dellold, CellStyle)
            'CellFormats
            i += 1
        Next

        For Each dellold In ss.CellStyleFormats
            Dim sheetel As CellFormat = CType(dellold, CellFormat)
            Dim tid = sheetel.FormatId
        Next
        i = 0
        For Each dellold In ss.Fonts
            Dim fontxxx As Spreadsheet.Font = CType(dellold, Spreadsheet.Font)
            If Not fontxxx.Color.Rgb Is Nothing Then
                Dim x = htmlHex2RGB(fontxxx.Color.Rgb.Value)
            End If
            i += 1
        Next
        Dim colorxx As IEnumerable(Of Spreadsheet.Color)
        i = 0
        colorxx = ss.Descendants(Of Spreadsheet.Color)
        For Each rgbcolor In colorxx
            If Not rgbcolor.Rgb Is Nothing Then
                htmlHex2RGB(rgbcolor.Rgb.Value)
            End If

            i += 1
        Next
    End Function

    Public Shared Function getCellStyleIndex(c As Cell) As UInt32Value
        Return c.StyleIndex
    End Function

    Public Shared Function listCellFormats(ByVal wbpart As WorkbookPart)
        Dim cellformats As IEnumerable(Of CellFormats)
        cellformats = wbpart.WorkbookStylesPart.Stylesheet.Descendants(Of CellFormats)
        For Each dellold In cellformats.FirstOrDefault.ChildElements
            Dim celformat As CellFormat
            celformat = CType(dellold, CellFormat)
        Next
    End Function

    ' Return the array of Red, Green and Blue components given
    ' the color represented as a hex string.
    Public Shared Function htmlHex2RGB(ICol As String, Optional ByVal splitChar As String = ":") As Integer()
        ' ICol is hex without "#". Example: "ff00ff" gives {255, 0, 255}.
        Return {System.Drawing.ColorTranslator.FromHtml("#" & ICol).R, System.Drawing.ColorTranslator.FromHtml("#" & ICol).G, System.Drawing.ColorTranslator.FromHtml("#" & ICol).B}
    End Function

    Public Shared Function RGB2HTMLColor(ByVal col() As Integer) As String
        ' Each component must be 0 to 255 or Color.FromArgb throws. The result has no "#".
        ' Example: {248, 105, 107} gives "F8696B".
        Return System.Drawing.ColorTranslator.ToHtml(System.Drawing.Color.FromArgb(col(0), col(1), col(2))).TrimStart("#"c)
    End Function

    Public Shared Function RGB2HTMLColor(ByVal r As Integer, g As Integer, b As Integer) As String
        Return System.Drawing.ColorTranslator.ToHtml(System.Drawing.Color.FromArgb(r, g, b)).TrimStart("#"c)
    End Function

    ' Set the workbook to recalculate all formulas fully when it is next loaded.
    Public Shared Function updateFormula(wbpart As WorkbookPart)
        ' CalculationProperties must already exist in the workbook. Nothing is saved here, so the
        ' caller saves the workbook.
        wbpart.Workbook.CalculationProperties.ForceFullCalculation = New BooleanValue(True)
        wbpart.Workbook.CalculationProperties.FullCalculationOnLoad = New BooleanValue(True)
    End Function

#Region "Data access Example worksheet iteration"
    Public Shared Function exampleGetSpreadsheetCell(ByRef worksheet As Worksheet, ByVal columnName As String, ByVal rowIndex As UInt32) As Cell
        Dim rows As IEnumerable(Of Row) = worksheet.GetFirstChild(Of SheetData).Elements(Of Row).Where(Function(r) r.RowIndex = rowIndex.ToString)
        If rows.Count = 0 Then
            Return Nothing
        End If

        Dim cells As IEnumerable(Of Cell) = rows.First.Elements(Of Cell).Where(Function(c)
                                                                                    ' Case-insensitive, so "a1" matches "A1".
                                                                                    Return String.Compare(c.CellReference.Value, columnName + rowIndex.ToString, True) = 0
                                                                                End Function)
        If cells.Count = 0 Then
            Return Nothing
        End If


        Return cells.First
    End Function
#End Region

    ' Remove a text item from the SharedStringTablePart
    Private Sub exampleRemoveSharedStringItem(ByVal shareStringId As Integer, ByRef document As SpreadsheetDocument)
        ' Verify that the text is not referred to by any other cell. 
        ' Examine all cells in all worksheets.
        Dim canDelete As Boolean = True
        ' The whole workbook is checked before anything is removed, because cells hold positions
        ' into the table and a removal shifts every later position.
        For Each wsPart In document.WorkbookPart.GetPartsOfType(Of WorksheetPart)()
            Dim workSheet As Worksheet = wsPart.Worksheet
            For Each scell In workSheet.GetFirstChild(Of SheetData)().Descendants(Of Cell)()
                If (scell.DataType IsNot Nothing AndAlso (scell.DataType.Value = CellValues.SharedString) _
                        AndAlso (scell.CellValue.Text = shareStringId.ToString)) Then
                    canDelete = False
                    Exit For
                End If
            Next
            If Not canDelete Then Exit For
        Next

        ' If the text is not referred to by any other cell, delete the item.
        If canDelete Then
            ' Remove the string item from the table.
            Dim shareStringPart As SharedStringTablePart = document.WorkbookPart.SharedStringTablePart
            If shareStringPart IsNot Nothing Then
                ' ElementAt throws on an index past the end rather than returning Nothing.
                Dim item As SharedStringItem = shareStringPart.SharedStringTable.Elements(Of SharedStringItem)().ElementAt(shareStringId)
                If item IsNot Nothing Then
                    item.Remove()

                    ' If we remove the shared string, all references later in the shared string table
                    ' in each worksheet will need to be reindexed.
                    For Each wsPart In document.WorkbookPart.GetPartsOfType(Of WorksheetPart)()
                        Dim workSheet As Worksheet = wsPart.Worksheet
                        For Each scell In workSheet.GetFirstChild(Of SheetData)().Descendants(Of Cell)()
                            If (scell.DataType IsNot Nothing AndAlso (scell.DataType.Value = CellValues.SharedString)) Then
                                Dim itemIndex = Int32.Parse(scell.CellValue.Text)
                                ' Example: removing item 3 turns references 4 and 5 into 3 and 4.
                                ' References below 3 stay as they are.
                                If itemIndex > shareStringId Then
                                    scell.CellValue.Text = (itemIndex - 1).ToString
                                End If
                            End If
                        Next

                        workSheet.Save()
                    Next
                    shareStringPart.SharedStringTable.Save()
                End If
            End If
        End If
    End Sub

    Public Shared Function getIntegerAsColumnName(ByVal index As Integer) As String
        Static chars() As Char = "ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray
        Dim value As String

        ' One-based: 1 gives "A", 26 "Z", 27 "AA", 52 "AZ" and 702 "ZZ". 0 is treated as 1, and a
        ' negative index throws.
        If index = 0 Then index = 1
        index -= 1
        Dim newindex As Integer = index \ 26 ' 26 letters this gets the left column letter ie 26 if more pass recursively to getIntegerAsColumnName
        If newindex > 0 Then
            value = getIntegerAsColumnName(newindex) & chars(index Mod 26)
        Else
            value = chars(index Mod 26)
        End If
        Return value

    End Function

    Public Shared Function getColumnNameAsInteger(ByVal name As String) As Integer
        Dim number As Integer = 0
        Dim pow As Integer = 1
        For i As Integer = name.Length - 1 To 0 Step -1
            ' Upper-case letters only. "AB" gives 1×26 + 2 = 28, while a lower-case "a" counts as
            ' 33. An empty name gives 0.
            number += (Asc(name(i)) - Asc("A"c) + 1) * pow
            pow *= 26
        Next i
        Return number
    End Function


    ''' <summary>
    ''' given a cellName from a cell format ie Cellreferencevalue like AA12 or BC112
    ''' return the row index
    ''' </summary>
    ''' <param name="cellName">A1,ZA121</param>
    ''' <returns></returns>
    ''' <remarks>Please ensure cellName has a column Name</remarks>
    Public Shared Function getCellRowIndex(ByVal cellName As String) As UInteger
        ' Takes the first run of digits, so a name with none makes Parse throw.
        Dim re As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\d+")
        Return UInteger.Parse(re.Match(cellName).Value)
    End Function

    Public Shared Function getCellRowIndex(ByVal cell As Cell) As UInteger
        Dim re As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\d+")
        Return UInteger.Parse(re.Match(cell.CellReference.Value).Value)
    End Function

    Public Shared Function getCellColumnIndex(ByVal cellName As String) As UInteger
        ' Takes the first run of letters, so lower-case references reach getColumnNameAsInteger
        ' unchanged.
        Dim re As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("[A-Za-z]+")
        Return getColumnNameAsInteger(re.Match(cellName).Value)
    End Function

    Public Shared Function getCellColumnIndex(ByVal cell As Cell) As UInteger
        Dim re As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("[A-Za-z]+")
        Return getColumnNameAsInteger(re.Match(cell.CellReference.Value).Value)
    End Function

    Public Shared Function getColumnName(ByVal cellName As String) As String
        Dim re As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("[A-Za-z]+")
        Return re.Match(cellName).Value
    End Function

    Public Shared Function getColumnName(ByVal cell As Cell) As String
        Dim re As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("[A-Za-z]+")
        Return re.Match(cell.CellReference.Value).Value
    End Function

#Region "cellvalues"
    '''<summary>
    ''' For the given worksheet in the 
    ''' specified SpreadsheetDocument, set the specified cell 
    ''' to the specified text.
    ''' </summary>
    Public Shared Function setCellValue(ByVal row As Integer, col As Integer, ByRef wbpart As WorkbookPart, ByRef wspart As WorksheetPart, ByVal value As String, Optional asFormula As Boolean = False) As Boolean
        ' Get a cell for the specified column and row.
        Dim acell As Cell = getCell(CUInt(row), CUInt(col), wspart)

        'For Now
        If asFormula Then
            ' A missing CellFormula is created first. The shared string table is not touched on
            ' this path.
            If acell.CellFormula Is Nothing Then acell.CellFormula = New CellFormula()
            acell.CellFormula.Text = value
            Return True
        End If
        Dim shareStringPart As SharedStringTablePart
        If wbpart.GetPartsOfType(Of SharedStringTablePart)().Count > 0 Then
            shareStringPart = wbpart.GetPartsOfType(Of SharedStringTablePart)().First
        Else
            shareStringPart = wbpart.AddNewPart(Of SharedStringTablePart)()
        End If
        Try
            ' Insert the text into the SharedStringTablePart.
            Dim index As Integer = InsertSharedStringItem(value, shareStringPart)

            ' Set the value of the cell.
            acell.CellValue = New CellValue(index.ToString)
            acell.DataType = New EnumValue(Of CellValues)(CellValues.SharedString)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Shared Function setCellValue(ByVal value As String, ByRef thecell As Cell, Optional ByVal asTextValue As Boolean = True) As Boolean
        Try
            ' A leading "=" stores the rest as a formula. CellValue and DataType are left as they
            ' were.
            If Not String.IsNullOrWhiteSpace(value) AndAlso value.Substring(0, 1) = "=" Then
                thecell.CellFormula = New CellFormula() With {
                    .Text = value.Substring(1)}
                Return True
            End If
            If Not asTextValue AndAlso IsNumeric(value) Then
                Dim valuenum As Double
                valuenum = value
                ' Values containing "." pass through Double and CStr. Other numeric text is
                ' written exactly as given.
                If value.Contains(".") Then
                    thecell.CellValue = New CellValue(CStr(valuenum))
                Else
                    thecell.CellValue = New CellValue(value)

                End If
                thecell.DataType = New EnumValue(Of CellValues)(CellValues.Number)
            Else
                thecell.CellValue = New CellValue(value)
                ' Text is written straight into the cell with type String rather than into the
                ' shared string table.
                thecell.DataType = New EnumValue(Of CellValues)(CellValues.[String])
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function

    Public Shared Function getCellValue(ByRef thecell As Cell, ByRef wbpart As WorkbookPart, Optional ByVal asFormula As Boolean = True) As String

        If thecell Is Nothing Then Return ""
        If asFormula Then
            If Not thecell.CellFormula Is Nothing Then
                Return "=" & thecell.CellFormula.InnerText
            End If
        End If
        ' InnerText joins all text under the cell, a formula's text included, so a formula cell
        ' reads its CellValue alone.
        Dim acell = thecell.InnerText
        If thecell.CellFormula IsNot Nothing Then
            acell = If(thecell.CellValue Is Nothing, "", thecell.CellValue.InnerText)
        End If

        If String.IsNullOrWhiteSpace(acell) Then
            Return ""
        End If
        If thecell.DataType IsNot Nothing Then
            Select Case thecell.DataType.Value
                Case CellValues.[String]
                    acell = thecell.CellValue.InnerText
                Case CellValues.SharedString
                    Dim sharedStringPart As SharedStringTablePart = wbpart.GetPartsOfType(Of SharedStringTablePart)().FirstOrDefault
                    If sharedStringPart Is Nothing Then
                        Exit Select
                    End If
                    ' The cell text is the zero-based position of the item in the shared string
                    ' table. With no table part, the raw number is returned.
                    acell = sharedStringPart.SharedStringTable.ElementAt(Integer.Parse(acell)).InnerText
                Case CellValues.Boolean
                    ' A Boolean cell stores "0" or "1". Anything other than "0" reads as TRUE.
                    If acell = "0" Then
                        acell = "FALSE"
                    Else
                        acell = "TRUE"
                    End If

            End Select
        End If
        Return acell
    End Function

    ' Given a workbook part, a worksheet part and a two dimensional array of values, outputs those values to the worksheet.
    Public Shared Function setCellValues(ByVal s(,) As String, ByRef wbpart As WorkbookPart, Optional ByRef wspart As WorksheetPart = Nothing, Optional ByVal append As Boolean = False, Optional ByVal omitHeader As Boolean = False,
   Optional ByVal colorMatch As SortedList(Of String, Integer) = Nothing, Optional asTextCells As Boolean = False, Optional rowTemplate As Row = Nothing, Optional ByVal lookForColorVal As Boolean = False,
   Optional ByVal colSep As String = ":") As Boolean

        ' The array is indexed as s(r,c); for a range like E3:J6 row 3 with col F is indexed as row (3-3)=0 and col F index (6-5)=1 

        Dim sheet = wbpart.Workbook.Descendants(Of Sheet)().FirstOrDefault
        Dim appendcount As UInteger
        If s Is Nothing Then Return False
        If s.Length = 0 Then Return False
        If wspart Is Nothing Then
            If sheet Is Nothing Then
                Throw New ArgumentException("sheetName")
            End If
            wspart = wbpart.GetPartById(sheet.Id)
        End If

        Dim maxrow_cols_index As UInteger() = getRowsandColumns(wspart)
        Dim stylesheet As Stylesheet = wbpart.WorkbookStylesPart.Stylesheet
        ' appendcount is the last row index. A value of 0 means an empty sheet and selects the
        ' first branch, which builds rows from scratch.
        appendcount = maxrow_cols_index(0)

        Dim curs = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim colorindex As Integer = -1
        If lookForColorVal Then
            ' Looks for a "color" or "colour" header in row 0 and row 2, so lookForColorVal needs
            ' at least three rows. Row 2 wins when both match.
            For i = 0 To s.GetUpperBound(1)
                If s(0, i) IsNot Nothing AndAlso (s(0, i).ToLower = "color" OrElse s(0, i).ToLower = "colour") Then
                    colorindex = i
                End If
                If s(2, i) IsNot Nothing AndAlso (s(2, i).ToLower = "color" OrElse s(2, i).ToLower = "colour") Then
                    colorindex = i
                End If
            Next
        End If
        If appendcount = 0 Then


            Dim sheetData = wspart.Worksheet.GetFirstChild(Of SheetData)
            Dim indexcols As IList(Of String)

            ' Iterate through the cells in the specified range.
            Dim cell As Cell
            For r = 0 To s.GetUpperBound(0)

                Dim row As Row = New Row With {
                    .RowIndex = CUInt(r + 1)
                    }


                ' Blank values get no cell, but their row is still appended, numbered r + 1 from
                ' row 1. omitHeader and append have no effect in this branch.
                For chng = 0 To s.GetUpperBound(1)

                    If Not String.IsNullOrWhiteSpace(s(r, chng)) Then
                        cell = New Cell With {
                            .CellReference = ExcelUtils.getIntegerAsColumnName(chng + 1) & (r + 1).ToString
                            }

                        setCellValue(s(r, chng), cell, asTextCells)

                        If Not colorMatch Is Nothing Then
                            ' colorMatch is keyed on the column-0 value of the same row and gives
                            ' an index into the lines of indexedcols.txt.
                            Dim colVarName As String = s(r, 0)
                            If indexcols Is Nothing Then
                                indexcols = getindexedcols()
                            End If
                            If colorMatch.ContainsKey(colVarName) Then
                                Dim colorcodeIndex As Integer = colorMatch(colVarName)
                                If colorMatch.ContainsKey(colVarName) Then
                                    cell.StyleIndex = ExcelUtils.getCreateCellFormatID(stylesheet, indexcols(colorcodeIndex), asTextCells)
                                End If
                            End If
                        End If

                        If lookForColorVal And chng = colorindex Then
                            ' A colour cell holds three parts, for example "215:85:165", and each
                            ' part must fit in a byte. Only the first character of colSep is used
                            ' for splitting.
                            If s(r, chng).Contains(colSep) Then
                                Dim hx = s(r, chng).Split(CType(colSep, Char))
                                If hx.GetUpperBound(0) = 2 Then
                                    Dim col As myColour
                                    col = New myColour With {
                                    .Red = CByte(hx(0)),
                                    .Green = CByte(hx(1)),
                                    .Blue = CByte(hx(2))
                                    }
                                    col.convert()
                                    cell.StyleIndex = ExcelUtils.getCreateCellFormatID(stylesheet, col.Hex, asTextCells)
                                End If
                            End If
                        End If
                        row.AppendChild(Of Cell)(cell)
                    End If

                Next

                sheetData.AppendChild(Of Row)(row)

            Next 'Rows of Table

        Else
            Dim cellref As Cell
            Dim indexcols As IList(Of String)

            Dim s2index As Integer
            s2index = 0
            Dim s1index As Integer = 0
            If append Then
                s1index = CInt(appendcount)
            End If
            If omitHeader Then

                s2index = 1

            End If
            ' In this branch every array cell is written, blank or not. append shifts the array
            ' below the last row, so a last row of 8 puts s(0, c) in row 9. omitHeader skips s(0,
            ' …) while the other rows keep their offset, so without append s(1, …) still lands in
            ' row 2.
            For r = 0 + s2index To s.GetUpperBound(0)
                For c = 0 To s.GetUpperBound(1)


                    ' With rowTemplate, a column the template lacks can give Nothing, and
                    ' setCellValue then returns False.
                    cellref = getInsertCellInWorksheet(CUInt(r + 1 + s1index), ExcelUtils.getIntegerAsColumnName(c + 1), wspart, True, rowTemplate)

                    setCellValue(s(r, c), cellref, asTextCells)
                    If Not colorMatch Is Nothing Then
                        Dim colVarName As String = s(r, 0)
                        If indexcols Is Nothing Then
                            indexcols = getindexedcols()
                        End If
                        If colorMatch.ContainsKey(colVarName) Then
                            Dim colorcodeIndex As Integer = colorMatch(colVarName)
                            If colorMatch.ContainsKey(colVarName) Then
                                cellref.StyleIndex = ExcelUtils.getCreateCellFormatID(stylesheet, indexcols(colorcodeIndex), asTextCells)
                            End If
                        End If
                    End If

                Next

            Next
        End If
        System.Windows.Forms.Cursor.Current = curs
        wspart.Worksheet.Save()
        wbpart.Workbook.Save()
        Return True

    End Function

#End Region
    ' Given a workbook part and optionally a worksheet part, read the sheet and
    ' return a two dimenional string array.
    Public Shared Function getCellValuesAsArray(ByVal wbpart As WorkbookPart, Optional ByVal wspart As WorksheetPart = Nothing, Optional ByVal readValuesnotFormulas As Boolean = False) As String(,)
        ' Get all the rows in the worksheet.

        Dim maxrow_cols_index As UInteger()
        Dim retu(,) As String
        Dim cols As UInteger

        If wspart Is Nothing Then
            Dim sheet = wbpart.Workbook.Descendants(Of Sheet)().FirstOrDefault
            If sheet Is Nothing Then
                Throw New ArgumentException("sheetName")
            End If
            wspart = wbpart.GetPartById(sheet.Id)
        End If
        'GEt size of array for retuen to dimension it
        maxrow_cols_index = getRowsandColumns(wspart)
        cols = maxrow_cols_index(1)
        'Shift to Zero Based.
        ReDim retu(CInt(maxrow_cols_index(0) - 1), CInt(cols - 1))
        ZentaDex.Utils.initArray(retu, "", False)

        Dim rows As IEnumerable(Of Row) = wspart.Worksheet.Descendants(Of Row)()
        For Each rw In rows

            For Each cell In rw.Descendants(Of Cell)
                Dim rownumber As UInteger = getCellRowIndex(cell)
                Dim cellnumber As UInteger = getCellColumnIndex(cell)
                retu(rownumber - 1, cellnumber - 1) = getCellValue(cell, wbpart, Not readValuesnotFormulas)
            Next
        Next
        Return retu

    End Function


    ' Given a worksheet, returns the last role index and the
    ' last column index in the worksheet.
    ' 
    ' returns (r,c) of last row and last column
    Public Shared Function getRowsandColumns(ByVal wsPart As WorksheetPart, Optional ByVal lastRowOnly As Boolean = False) As UInteger()
        ' Get all the rows in the worksheet.
        Dim rows As List(Of Row) = wsPart.Worksheet.Descendants(Of Row).ToList
        Dim lastrow As UInteger
        If rows.Count > 0 Then
            ' Rows and cells are read in document order. The last row element gives the row count
            ' and each row's last cell gives its width, so both rely on ascending order.
            lastrow = CType(rows.Last.RowIndex(), UInteger)
            If lastRowOnly Then
                Return {lastrow, 0}
            End If
            Dim tempcolval As UInteger
            Dim lastcolval As UInteger = 0
            For Each rowxxx In rows
                Dim cellsxx = rowxxx.Descendants(Of Cell).ToList
                If cellsxx.Count > 0 Then
                    tempcolval = getCellColumnIndex(cellsxx.Last)
                    If tempcolval > lastcolval Then
                        lastcolval = tempcolval
                    End If
                End If
            Next
            Return {lastrow, lastcolval}
        Else
            ' An empty sheet gives {0, 0}.
            Return New UInteger(1) {}
        End If
    End Function

    Public Shared Function openCreateWorkbook(ByVal filepath As String, Optional ByVal makeeditable As Boolean = True) As SpreadsheetDocument
        Dim copyOfXL As SpreadsheetDocument = Nothing
        ' An existing file opens with makeeditable. A new file is always created editable.
        If IO.File.Exists(filepath) Then
            Try
                copyOfXL = SpreadsheetDocument.Open(filepath, makeeditable)
                Return copyOfXL
            Catch ex As Exception
                ' Open failures are shown in a message box and Nothing is returned, so callers
                ' must test for Nothing.
                MsgBox(ex.Message & ExtensionsModule.myRepeat(ControlChars.CrLf, 2) & ex.StackTrace)
                Return Nothing
            End Try
        Else
            ' If the path does not exists create a new document as editable.
            copyOfXL = SpreadsheetDocument.Create(filepath, SpreadsheetDocumentType.Workbook)
            ' Add a WorkbookPart to the document.
            Dim workbookpart As WorkbookPart = copyOfXL.AddWorkbookPart

            ' Add Sheets to the Workbook.
            workbookpart.Workbook = New Workbook()

            ' Append a new worksheet and associate it with the workbook.
            Dim worksheetPart As WorksheetPart = workbookpart.AddNewPart(Of WorksheetPart)()
            worksheetPart.Worksheet = New Worksheet(New SheetData())

            ' Add Sheets to the Workbook.
            Dim sstpart As SharedStringTablePart = copyOfXL.WorkbookPart.AddNewPart(Of SharedStringTablePart)()
            sstpart.SharedStringTable = New SharedStringTable()
            sstpart.SharedStringTable.Save()
            ' Sheets must exist before InsertWorksheet, which appends to it. The styles part is
            ' added so the style helpers find a Stylesheet.
            copyOfXL.WorkbookPart.Workbook.Sheets = New Sheets()
            copyOfXL.WorkbookPart.Workbook.Save()
            copyOfXL.WorkbookPart.AddNewPart(Of WorkbookStylesPart).Stylesheet = exampleCreateStylesheetNew()
            ' Adds the listed sheet. With no sheets yet it gets id 1 and the name "Sheet1".
            InsertWorksheet(workbookpart)
            workbookpart.Workbook.Save()
            Return copyOfXL
        End If

    End Function

    ' Add conditional formatting to the range: a three colour scale, or when onlyTop a fill on the top topPercent percent of ranked cells.
    Public Shared Function heatmap(ByVal ws As Worksheet, ByVal ss As Stylesheet, Optional ByVal cellsRange As String = "", Optional ByVal onlyTop As Boolean = False, Optional ByVal topPercent As Integer = 20)
        If String.IsNullOrWhiteSpace(cellsRange) Then
            ' Without a range, the worksheet must have a dimension element.
            cellsRange = ws.SheetDimension.Reference
        End If
        Dim condFormatting As New ConditionalFormatting With {
            .SequenceOfReferences = New ListValue(Of StringValue) With {.InnerText = cellsRange}
        }
        If Not onlyTop Then
            ' colour scale from minimum through the 50th percentile to maximum
            Dim scaleRule As New ConditionalFormattingRule With {
                .Type = ConditionalFormatValues.ColorScale,
                .Priority = 1
            }
            Dim scale As New ColorScale()
            Dim minValue As New ConditionalFormatValueObject With {.Type = ConditionalFormatValueObjectValues.Min}
            Dim midValue As New ConditionalFormatValueObject With {.Type = ConditionalFormatValueObjectValues.Percentile, .Val = "50"}
            Dim maxValue As New ConditionalFormatValueObject With {.Type = ConditionalFormatValueObjectValues.Max}
            Dim rgbValues(2) As Integer
            ' Colours for min, 50th percentile and max: {248, 105, 107} gives "F8696B", {255, 235,
            ' 132} gives "FFEB84" and {99, 190, 123} gives "63BE7B".
            rgbValues(0) = 248
            rgbValues(1) = 105
            rgbValues(2) = 107
            Dim minColor As New Spreadsheet.Color With {.Rgb = RGB2HTMLColor(rgbValues)}
            rgbValues(0) = 255
            rgbValues(1) = 235
            rgbValues(2) = 132
            Dim midColor As New Spreadsheet.Color With {.Rgb = RGB2HTMLColor(rgbValues)}
            rgbValues(0) = 99
            rgbValues(1) = 190
            rgbValues(2) = 123
            Dim maxColor As New Spreadsheet.Color With {.Rgb = RGB2HTMLColor(rgbValues)}
            ' The three value objects must come before the three colours. The nth colour pairs
            ' with the nth value.
            scale.Append(minValue)
            scale.Append(midValue)
            scale.Append(maxValue)
            scale.Append(minColor)
            scale.Append(midColor)
            scale.Append(maxColor)
            scaleRule.Append(scale)
            condFormatting.Append(scaleRule)
            Dim margins = ws.Descendants(Of PageMargins)()
            ' conditionalFormatting must come before pageMargins in a worksheet, so the sheet
            ' needs a PageMargins element. First throws otherwise.
            ws.InsertBefore(condFormatting, margins.First)
        Else
            ss.Descendants(Of DifferentialFormat)()
            ' The new differential format's index is the count before the append.
            ' DifferentialFormats must exist and carry Count.
            Dim newFormatId As New UInt32Value(ss.DifferentialFormats.Count.Value)
            Dim topFormat As New DifferentialFormat()
            Dim topFill As New Fill()
            Dim topPattern As New PatternFill()
            Dim greenValues(2) As Integer
            greenValues(0) = 0
            greenValues(1) = 255
            greenValues(2) = 0
            ' Example: {0, 255, 0} gives "00FF00".
            Dim topBackground As New BackgroundColor With {.Rgb = RGB2HTMLColor(greenValues)}
            topPattern.Append(topBackground)
            topFill.Append(topPattern)
            topFormat.Append(topFill)
            ss.DifferentialFormats.Append(topFormat)
            ss.DifferentialFormats.Count.Value += 1
            Dim topRank As New UInt32Value(CUInt(topPercent))
            Dim topRule As New ConditionalFormattingRule With {
                .Type = ConditionalFormatValues.Top10,
                .FormatId = newFormatId,
                .Priority = 1,
                .Percent = True,
                .Rank = topRank
            }
            condFormatting.Append(topRule)
            Dim margins = ws.Descendants(Of PageMargins)()
            ws.InsertBefore(condFormatting, margins.First)
        End If
    End Function

    Public Shared Sub exampleOpen() ' As String()
        Dim filepath = "c:\temp\heat2.xlsx"
        Dim theDoc = ExcelUtils.openCreateWorkbook(filepath, True)

        ' Get the workbook part of the document.
        Dim workBookpart As WorkbookPart = theDoc.WorkbookPart


        ' Get the first sheet.
        Dim theSheet = workBookpart.Workbook.Descendants(Of Sheet)().FirstOrDefault

        ' Retrieve a reference to the worksheet part.
        Dim WSpart As WorksheetPart = CType(workBookpart.GetPartById(theSheet.Id), WorksheetPart)
        Dim ss As Stylesheet = workBookpart.WorkbookStylesPart.Stylesheet
        Dim workSheet As Worksheet = WSpart.Worksheet
        heatmap(workSheet, ss, "A1:J10", True, 40)

        workSheet.Save()
        getCellValuesAsArray(workBookpart, WSpart)
        WSpart.Worksheet.Save() 'save each cell in the worksheet xml file.
        theDoc.Close()
    End Sub

    Public Shared Sub exampleXL() ' As String()
        Dim xlfile As SpreadsheetDocument = openCreateWorkbook("c:\temp\textxl1.xlsx", True)
        If Not (xlfile Is Nothing) Then
            Dim wbpart As WorkbookPart = xlfile.WorkbookPart
            Dim sheet = wbpart.Workbook.Descendants(Of Sheet)().FirstOrDefault
            If sheet Is Nothing Then
                Throw New ArgumentException("sheetName")
            End If
            Dim wspart As WorksheetPart = CType(wbpart.GetPartById(sheet.Id), WorksheetPart)
            Dim colref As String = RGB2HTMLColor({215, 85, 165}).ToLower 'we may need to create a cell format for this color..see getCreatecellformatid
            Dim itm = wbpart.WorkbookStylesPart.Stylesheet
            Dim sc = getCreateCellFormatID(itm, colref)
            Dim inplace = getCellValuesAsArray(wbpart, wspart)

            Dim twodarray(5, 5) As String
            Dim rr As Integer
            Dim cc As Integer
            For rr = 0 To 5
                For cc = 0 To 5
                    twodarray(rr, cc) = "fred " & (rr * cc).ToString
                Next
            Next
            setCellValues(twodarray, wbpart, wspart)
        End If
        If xlfile IsNot Nothing Then
            xlfile.Close()
        End If

    End Sub

    ' Get a list of the sheets in the workbook file, or only the sheet with the given name.
    Public Shared Function getExcelSheets(ByVal filename As String, Optional ByVal name As String = Nothing) As List(Of Sheet)
        ' A missing file is created by openCreateWorkbook, so this then returns its single default
        ' sheet.
        Dim xlDoc As SpreadsheetDocument = openCreateWorkbook(filename, False)
        If xlDoc Is Nothing Then
            MsgBox("Unable to open Excel file: " & filename)
            Return Nothing
        End If
        Dim sheetList As IEnumerable(Of Sheet) = xlDoc.WorkbookPart.Workbook.Descendants(Of Sheet)().ToList
        If name Is Nothing Then
            xlDoc.Close()
            Return sheetList
        End If
        For Each sheetxx In sheetList
            ' Names compare case-insensitively. The first match is returned alone, and no match
            ' gives Nothing.
            If sheetxx.Name.Value.ToLower = name.ToLower Then
                Dim found As New List(Of Sheet)
                found.Add(sheetxx)
                xlDoc.Close()
                Return found
            End If
        Next
        xlDoc.Close()
        Return Nothing
    End Function

    ' Get a list of the sheets in the workbook part, or only the sheet with the given name.
    Public Shared Function getExcelSheets(ByVal wbpart As WorkbookPart, Optional ByVal name As String = Nothing) As List(Of Sheet)
        Dim sheetList As IEnumerable(Of Sheet) = wbpart.Workbook.Descendants(Of Sheet)().ToList
        If name Is Nothing Then
            Return sheetList
        End If
        For Each sheetxx In sheetList
            ' Same matching as the file overload: case-insensitive, first match only, Nothing when
            ' none match.
            If sheetxx.Name.Value.ToLower = name.ToLower Then
                Return New List(Of Sheet) From {sheetxx}
            End If
        Next
        Return Nothing
    End Function

End Class
