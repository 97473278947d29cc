' Stand-in for the Excel interop assembly (namespace Microsoft.Office.Interop.Excel): a plain
' stand-in written from the calls in 002_zentadex/src/Utils*.vb, holding only the members they call,
' in the forms they call them. There is no Excel program here. A workbook is a real file, read and
' written through ClosedXML: an .xlsx package, or comma-separated text when its name ends in .csv.
' What only shows or places things (DisplayAlerts, Caption, Hwnd, Hidden, RowHeight, ColumnWidth)
' is only stored. Formula dependents are not traced, so Dependents raises Excel's "no cells" error.
Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel

Namespace Global.Microsoft.Office.Interop.Excel

    Public Enum XlCellType
        xlCellTypeFormulas = -4123
        xlCellTypeConstants = 2
    End Enum

    Public Enum XlReferenceStyle
        xlA1 = 1
    End Enum

    ''' <summary>What New Excel.Application or CreateObject("Excel.Application") makes: a list of
    ''' open workbooks.</summary>
    <ComVisible(True), ProgId("Excel.Application")>
    Public Class Application
        Public Property DisplayAlerts As Boolean = True
        Public Property Caption As String = "Excel"
        ''' <summary>No window exists, so this stays 0 unless set.</summary>
        Public Property Hwnd As Integer
        ''' <summary>The version whose format (.xlsx) the workbooks are written in.</summary>
        Public ReadOnly Property Version As String = "16.0"
        Public ReadOnly Property Workbooks As Workbooks

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        Public ReadOnly Property Parent As Application
            Get
                Return Me
            End Get
        End Property

        ''' <summary>The active sheet of the workbook opened or added last; Nothing when none is open.</summary>
        Public ReadOnly Property ActiveSheet As Object
            Get
                If Workbooks.Count = 0 Then Return Nothing
                Return Workbooks(Workbooks.Count).ActiveSheet
            End Get
        End Property

        ''' <summary>Closes every open workbook without saving it.</summary>
        Public Sub Quit()
            Do While Workbooks.Count > 0
                Workbooks(1).Close()
            Loop
        End Sub

        Public Function Union(Arg1 As Range, Arg2 As Range) As Range
            Return New Range(Arg1.Worksheet, Arg1.areaList.Concat(Arg2.areaList))
        End Function
    End Class

    Public Class Workbooks
        Private ReadOnly list As New List(Of Workbook)
        Public ReadOnly Property Application As Application

        Friend Sub New(app As Application)
            Application = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Workbook
            Get
                Return list(Index - 1)
            End Get
        End Property

        ''' <summary>A new workbook with one empty sheet, Sheet1, and no file until SaveAs.</summary>
        Public Function Add() As Workbook
            Dim book As New XLWorkbook()
            book.Worksheets.Add("Sheet1")
            Return Opened(New Workbook(Application, book, Nothing))
        End Function

        ''' <summary>Reads Filename: comma-separated text when it ends in .csv (one sheet named after
        ''' the file, each line on its own row), else an .xlsx package. There are no links to update,
        ''' and a read-only workbook can still be saved under another name.</summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing) As Workbook
            If Not File.Exists(Filename) Then Throw New COMException("'" & Filename & "' could not be found.", &H800A03EC)
            Dim book As XLWorkbook
            If Workbook.IsCsv(Filename) Then
                book = New XLWorkbook()
                Dim name As String = Path.GetFileNameWithoutExtension(Filename)
                For Each c As Char In "[]:*?/\"
                    name = name.Replace(c, "_"c)
                Next
                Dim ws As IXLWorksheet = book.Worksheets.Add(Left(name, 31))
                Using parser As New Global.Microsoft.VisualBasic.FileIO.TextFieldParser(Filename)
                    parser.SetDelimiters(",")
                    Do Until parser.EndOfData
                        Dim r As Integer = CInt(parser.LineNumber)
                        Dim fields() As String = parser.ReadFields()
                        For c As Integer = 0 To fields.Length - 1
                            Range.Store(ws.Cell(r, c + 1), fields(c))
                        Next
                    Loop
                End Using
            Else
                book = New XLWorkbook(Filename)
            End If
            Return Opened(New Workbook(Application, book, Filename))
        End Function

        Private Function Opened(wb As Workbook) As Workbook
            list.Add(wb)
            Return wb
        End Function

        Friend Sub Remove(wb As Workbook)
            list.Remove(wb)
        End Sub
    End Class

    Public Class Workbook
        Friend ReadOnly Book As XLWorkbook
        Private savedAs As String
        Private package As MemoryStream
        Public ReadOnly Property Application As Application
        Public ReadOnly Property Worksheets As Sheets

        Friend Sub New(app As Application, book As XLWorkbook, file As String)
            Application = app
            Me.Book = book
            savedAs = file
            Worksheets = New Sheets(app, book.Worksheets.Select(Function(s) New Worksheet(s)))
        End Sub

        Friend Shared Function IsCsv(file As String) As Boolean
            Return Path.GetExtension(file).Equals(".csv", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>The sheet marked active in the file, else the first.</summary>
        Public ReadOnly Property ActiveSheet As Object
            Get
                Dim active As IXLWorksheet = If(Book.Worksheets.FirstOrDefault(Function(s) s.TabActive), Book.Worksheet(1))
                Return Worksheets(active.Name)
            End Get
        End Property

        Public Sub Save()
            If savedAs Is Nothing Then Throw New COMException("The workbook has no file name yet; use SaveAs.", &H800A03EC)
            SaveAs(savedAs)
        End Sub

        ''' <summary>Writes the active sheet as comma-separated text when Filename ends in .csv, else
        ''' the whole workbook as an .xlsx package.</summary>
        Public Sub SaveAs(Filename As String)
            If IsCsv(Filename) Then
                Dim ws As IXLWorksheet = DirectCast(ActiveSheet, Worksheet).Sheet
                Dim lastRow As Integer = If(ws.LastRowUsed()?.RowNumber(), 0)
                Dim lastCol As Integer = If(ws.LastColumnUsed()?.ColumnNumber(), 0)
                Dim text As New Text.StringBuilder()
                For r As Integer = 1 To lastRow
                    Dim fields(lastCol - 1) As String
                    For c As Integer = 1 To lastCol
                        Dim s As String = ws.Cell(r, c).GetFormattedString()
                        If s.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then s = """" & s.Replace("""", """""") & """"
                        fields(c - 1) = s
                    Next
                    text.Append(String.Join(",", fields)).Append(ControlChars.CrLf)
                Next
                File.WriteAllText(Filename, text.ToString())
            Else
                ' ClosedXML reads the package it was loaded from, or last saved to, while it saves, so
                ' the package is built in memory (and kept there) before any file is overwritten.
                package = New MemoryStream()
                Book.SaveAs(package)
                File.WriteAllBytes(Filename, package.ToArray())
            End If
            savedAs = Filename
        End Sub

        ''' <summary>Saves first only when SaveChanges is True; unsaved changes are otherwise dropped.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
            Application.Workbooks.Remove(Me)
            Book.Dispose()
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly list As List(Of Worksheet)
        Public ReadOnly Property Application As Application

        Friend Sub New(app As Application, sheets As IEnumerable(Of Worksheet))
            Application = app
            list = sheets.ToList()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        ''' <summary>By 1-based position or by name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then Return list.First(Function(w) w.Name.Equals(CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return list(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Friend ReadOnly Sheet As IXLWorksheet
        Public Property ProtectDrawingObjects As Boolean
        Public Property ProtectScenarios As Boolean

        Friend Sub New(ws As IXLWorksheet)
            Sheet = ws
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Sheet.Name
            End Get
        End Property

        Public ReadOnly Property ProtectContents As Boolean
            Get
                Return Sheet.Protection.IsProtected
            End Get
        End Property

        Public ReadOnly Property StandardHeight As Double
            Get
                Return Sheet.RowHeight
            End Get
        End Property

        Public ReadOnly Property StandardWidth As Double
            Get
                Return Sheet.ColumnWidth
            End Get
        End Property

        ''' <summary>The sheet's pictures, each reaching to its bottom-right cell.</summary>
        Public ReadOnly Property Shapes As List(Of Shape)
            Get
                Return Sheet.Pictures.Select(Function(p) New Shape(Cells(If(p.BottomRightCell, p.TopLeftCell).Address.RowNumber, If(p.BottomRightCell, p.TopLeftCell).Address.ColumnNumber))).ToList()
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, Excel.Range.MaxRows, Excel.Range.MaxColumns)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return Cells.Rows
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return Cells.Columns
            End Get
        End Property

        ''' <summary>From the first to the last cell holding something; A1 on an empty sheet.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim used As IXLRange = Sheet.RangeUsed()
                If used Is Nothing Then Return New Range(Me, 1, 1, 1, 1)
                With used.RangeAddress
                    Return New Range(Me, .FirstAddress.RowNumber, .FirstAddress.ColumnNumber, .LastAddress.RowNumber, .LastAddress.ColumnNumber)
                End With
            End Get
        End Property

        ''' <summary>Cell1 and Cell2 are ranges or A1 addresses such as "B2" or "A1:C3".</summary>
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Dim a() As Integer = Excel.Range.Box(Me, Cell1)
            If Cell2 Is Nothing Then Return New Range(Me, a(0), a(1), a(2), a(3))
            Dim b() As Integer = Excel.Range.Box(Me, Cell2)
            Return New Range(Me, Math.Min(a(0), b(0)), Math.Min(a(1), b(1)), Math.Max(a(2), b(2)), Math.Max(a(3), b(3)))
        End Function

        ''' <summary>Contents:=False leaves the cells unprotected; the other two flags are stored.</summary>
        Public Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing, Optional Scenarios As Object = Nothing)
            ProtectDrawingObjects = DrawingObjects IsNot Nothing AndAlso CBool(DrawingObjects)
            ProtectScenarios = Scenarios IsNot Nothing AndAlso CBool(Scenarios)
            If (Contents Is Nothing OrElse CBool(Contents)) AndAlso Not Sheet.Protection.IsProtected Then Sheet.Protect(CStr(Password))
        End Sub

        ''' <summary>A wrong password raises error 1004, as in Excel.</summary>
        Public Sub Unprotect(Optional Password As Object = Nothing)
            Try
                Sheet.Unprotect(CStr(Password))
            Catch ex As Exception
                Throw New COMException(ex.Message, &H800A03EC)
            End Try
        End Sub
    End Class

    ''' <summary>A picture on a sheet.</summary>
    Public Class Shape
        Public ReadOnly Property BottomRightCell As Range

        Friend Sub New(cell As Range)
            BottomRightCell = cell
        End Sub
    End Class

    ''' <summary>One or more rectangular areas of a sheet. Cells(r, c) and the default Item(r, c)
    ''' count from the range's top-left cell; Item("5:10") takes whole rows.</summary>
    Public Class Range
        Public Const MaxRows As Integer = 1048576
        Public Const MaxColumns As Integer = 16384
        Public ReadOnly Property Worksheet As Worksheet
        ''' <summary>Each area as first row, first column, last row, last column on the sheet.</summary>
        Friend ReadOnly areaList As List(Of Integer())
        ''' <summary>What Count counts: 0 cells, 1 rows, 2 columns.</summary>
        Private ReadOnly countBy As Integer
        Public Property Hidden As Object
        Public Property RowHeight As Object
        Public Property ColumnWidth As Object

        Friend Sub New(ws As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, Optional countBy As Integer = 0)
            Me.New(ws, {New Integer() {r1, c1, r2, c2}})
            Me.countBy = countBy
        End Sub

        Friend Sub New(ws As Worksheet, areas As IEnumerable(Of Integer()))
            Worksheet = ws
            areaList = areas.ToList()
        End Sub

        Private ReadOnly Property A As Integer()
            Get
                Return areaList(0)
            End Get
        End Property

        Private ReadOnly Property Sheet As IXLWorksheet
            Get
                Return Worksheet.Sheet
            End Get
        End Property

        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Range
            Get
                If ColumnIndex Is Nothing AndAlso TypeOf RowIndex Is String Then
                    Dim p() As String = CStr(RowIndex).Split(":"c)
                    Return New Range(Worksheet, A(0) + CInt(p(0)) - 1, A(1), A(0) + CInt(p(p.Length - 1)) - 1, A(3), 1)
                End If
                Dim r As Integer = A(0) + CInt(RowIndex) - 1, c As Integer = A(1) + CInt(ColumnIndex) - 1
                Return New Range(Worksheet, r, c, r, c)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Worksheet, areaList)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Worksheet, A(0), A(1), A(2), A(3), 1)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Worksheet, A(0), A(1), A(2), A(3), 2)
            End Get
        End Property

        Public ReadOnly Property Count As Long
            Get
                Dim rows As Long = A(2) - A(0) + 1, cols As Long = A(3) - A(1) + 1
                Return If(countBy = 1, rows, If(countBy = 2, cols, rows * cols))
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return A(0)
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return A(1)
            End Get
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(Worksheet, A(0), 1, A(2), MaxColumns, 1)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Worksheet, 1, A(1), MaxRows, A(3), 2)
            End Get
        End Property

        Public ReadOnly Property Areas As List(Of Range)
            Get
                Return areaList.Select(Function(x) New Range(Worksheet, {x})).ToList()
            End Get
        End Property

        ''' <summary>An address inside this range: Range("A1") is its top-left cell.</summary>
        Public Function Range(Cell1 As Object) As Range
            Dim b() As Integer = Box(Worksheet, Cell1)
            Return New Range(Worksheet, A(0) + b(0) - 1, A(1) + b(1) - 1, A(0) + b(2) - 1, A(1) + b(3) - 1)
        End Function

        Friend Shared Function Box(ws As Worksheet, cell As Object) As Integer()
            Dim rg As Range = TryCast(cell, Range)
            If rg IsNot Nothing Then Return rg.A
            Dim a As IXLRangeAddress = ws.Sheet.Range(CStr(cell).Replace("$", "")).RangeAddress
            Return {a.FirstAddress.RowNumber, a.FirstAddress.ColumnNumber, a.LastAddress.RowNumber, a.LastAddress.ColumnNumber}
        End Function

        ''' <summary>One value for a single cell; for more, a 1-based two-dimensional array of the
        ''' first area. Setting takes such an array, or one value for every cell.</summary>
        Public Property Value As Object
            Get
                If A(0) = A(2) AndAlso A(1) = A(3) Then Return Read(Sheet.Cell(A(0), A(1)))
                Dim arr As Array = Array.CreateInstance(GetType(Object), {A(2) - A(0) + 1, A(3) - A(1) + 1}, {1, 1})
                For r As Integer = A(0) To A(2)
                    For c As Integer = A(1) To A(3)
                        arr.SetValue(Read(Sheet.Cell(r, c)), r - A(0) + 1, c - A(1) + 1)
                    Next
                Next
                Return arr
            End Get
            Set(v As Object)
                Dim arr As Array = TryCast(v, Array)
                For r As Integer = A(0) To A(2)
                    For c As Integer = A(1) To A(3)
                        If arr Is Nothing Then
                            Store(Sheet.Cell(r, c), v)
                        Else
                            Store(Sheet.Cell(r, c), arr.GetValue(r - A(0) + arr.GetLowerBound(0), c - A(1) + arr.GetLowerBound(1)))
                        End If
                    Next
                Next
            End Set
        End Property

        Friend Shared Function Read(cell As IXLCell) As Object
            If cell.IsEmpty() Then Return Nothing
            Select Case cell.DataType
                Case XLDataType.Boolean : Return cell.GetBoolean()
                Case XLDataType.Number : Return cell.GetDouble()
                Case XLDataType.DateTime : Return cell.GetDateTime()
                Case XLDataType.TimeSpan : Return cell.GetTimeSpan().TotalDays
                Case Else : Return cell.GetString()
            End Select
        End Function

        ''' <summary>As Excel takes an entry: text that reads as a number becomes that number, and a
        ''' leading apostrophe keeps the rest as text.</summary>
        Friend Shared Sub Store(cell As IXLCell, v As Object)
            Dim s As String = TryCast(v, String)
            Dim d As Double
            If v Is Nothing OrElse s = "" Then
                cell.Clear(XLClearOptions.Contents)
            ElseIf s Is Nothing Then
                cell.Value = v
            ElseIf s.StartsWith("'") Then
                cell.SetValue(s.Substring(1))
            ElseIf Double.TryParse(s, d) Then
                cell.SetValue(d)
            Else
                cell.SetValue(s)
            End If
        End Sub

        ''' <summary>The part of the first area that lies inside the sheet's used cells, or Nothing.</summary>
        Private Function UsedPart() As IXLRange
            Dim lastRow As Integer = If(Sheet.LastRowUsed()?.RowNumber(), 0)
            Dim lastCol As Integer = If(Sheet.LastColumnUsed()?.ColumnNumber(), 0)
            If A(0) > lastRow OrElse A(1) > lastCol Then Return Nothing
            Return Sheet.Range(A(0), A(1), Math.Min(A(2), lastRow), Math.Min(A(3), lastCol))
        End Function

        ''' <summary>The first cell, row by row, whose text contains What, ignoring case; Nothing
        ''' when none does.</summary>
        Public Function Find(What As Object) As Range
            Dim used As IXLRange = UsedPart()
            If used Is Nothing Then Return Nothing
            Dim hit As IXLCell = used.CellsUsed().FirstOrDefault(Function(c) c.GetFormattedString().IndexOf(CStr(What), StringComparison.OrdinalIgnoreCase) >= 0)
            If hit Is Nothing Then Return Nothing
            Return New Range(Worksheet, hit.Address.RowNumber, hit.Address.ColumnNumber, hit.Address.RowNumber, hit.Address.ColumnNumber)
        End Function

        ''' <summary>Whole rows or columns are removed; other cells close up from below.</summary>
        Public Sub Delete()
            Dim used As IXLRange = UsedPart()
            If used Is Nothing Then Return
            With used.RangeAddress
                If A(1) = 1 AndAlso A(3) = MaxColumns Then
                    Sheet.Rows(.FirstAddress.RowNumber, .LastAddress.RowNumber).Delete()
                ElseIf A(0) = 1 AndAlso A(2) = MaxRows Then
                    Sheet.Columns(.FirstAddress.ColumnNumber, .LastAddress.ColumnNumber).Delete()
                Else
                    used.Delete(XLShiftDeletedCells.ShiftCellsUp)
                End If
            End With
        End Sub

        Public Sub Clear()
            UsedPart()?.Clear()
        End Sub

        Public Sub ClearContents()
            UsedPart()?.Clear(XLClearOptions.Contents)
        End Sub

        ''' <summary>Each cell of the kind becomes an area; none raises error 1004, as in Excel.</summary>
        Public Function SpecialCells(Type As XlCellType) As Range
            Dim used As IXLRange = UsedPart()
            Dim hits As New List(Of Integer())
            If used IsNot Nothing Then
                For Each c As IXLCell In used.CellsUsed()
                    If c.HasFormula = (Type = XlCellType.xlCellTypeFormulas) Then hits.Add({c.Address.RowNumber, c.Address.ColumnNumber, c.Address.RowNumber, c.Address.ColumnNumber})
                Next
            End If
            If hits.Count = 0 Then Throw NoCells()
            Return New Range(Worksheet, hits)
        End Function

        Public ReadOnly Property Dependents As Range
            Get
                Throw NoCells()
            End Get
        End Property

        Private Shared Function NoCells() As COMException
            Return New COMException("No cells were found.", &H800A03EC)
        End Function

        ''' <summary>For example "$A$1" or "$B$2:$D$7"; areas are joined with commas.</summary>
        Public Function AddressLocal(Optional RowAbsolute As Boolean = True, Optional ColumnAbsolute As Boolean = True, Optional ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1) As String
            Dim cr As String = If(RowAbsolute, "$", ""), cc As String = If(ColumnAbsolute, "$", "")
            Dim cell As Func(Of Integer, Integer, String) = Function(r, c) cc & XLHelper.GetColumnLetterFromNumber(c) & cr & r
            Return String.Join(",", areaList.Select(Function(x) cell(x(0), x(1)) & If(x(0) = x(2) AndAlso x(1) = x(3), "", ":" & cell(x(2), x(3)))))
        End Function
    End Class

End Namespace
