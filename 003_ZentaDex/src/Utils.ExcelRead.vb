' Reads, writes and opens spreadsheet files for a Revit add-in, using the Open XML SDK to load the
' first worksheet (or a chosen one) into a two-dimensional string array and to write such an array
' back. Before touching a file, most of these routines call windowUtils.windowToFront with its
' name and treat a True result as the file already being open elsewhere, then stop. ExcelRead
' hands .csv files to ExcelReadCSV and can filter rows by a search string, while
' ExcelReadAsSortedList turns a two-column sheet into key/value pairs. Small helpers wrap Revit
' element ids into lists and show a message dialog that can also write to the log.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.Drawing.Printing
Imports System.IO
Imports System.Management
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Windows
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.ArchitecturalConversion
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI.Events
Imports VB = Microsoft.VisualBasic
Imports WF = System.Windows.Forms
Partial Public Class Utils

    ''' <summary>
    ''' Wraps one element's id in a single-item list for calls that take an id collection.
    ''' </summary>
    Public Shared Function elementAsElementIDCollection(e As Element) As List(Of ElementId)

        Dim returnList As New List(Of ElementId)

        returnList.Add(e.Id)

        Return returnList

    End Function

    ''' <summary>
    ''' Collects the ids of elements in the set, skipping any whose IsValidObject is False or whose
    ''' Id is Nothing; an empty set gives an empty list, returned as the List it was created as.
    ''' </summary>
    Public Shared Function elementSetasIDset2014(es As ElementSet) As List(Of ElementId)
        Dim returned As ICollection(Of ElementId) = New List(Of ElementId)
        For Each e As Element In es
            If e.IsValidObject Then
                If e IsNot Nothing Then
                    If e.Id IsNot Nothing Then returned.Add(e.Id)
                End If
            End If
        Next

        Return returned
    End Function
    ''' <summary>
    ''' Shows text in an ErrorLogForm dialog and returns True only when the dialog closes with OK;
    ''' empty or whitespace text shows nothing and returns True, so callers that treat True as
    ''' "continue" carry on. timer is passed to the form's constructor.
    ''' </summary>
    Public Shared Function errorLog(ByVal text As String,
                     Optional ByVal Title As String = "ZentaDex Information",
                     Optional ByVal errorToLog As Boolean = True,
                     Optional ByVal showOKinButton As Boolean = False,
                     Optional ByVal timer As Integer = Nothing,
                     Optional okButtonText As String = Nothing,
                     Optional cancelButtonText As String = Nothing) As Boolean
        If Not String.IsNullOrWhiteSpace(text) Then
            ' Title and text are logged as one entry before the dialog opens, so the entry exists
            ' even when the user cancels.
            If errorToLog Then writelog(Title & vbCrLf & text, "", False, False, False, False, False, False)
            Dim f As ErrorLogForm = New ErrorLogForm(timer)

            f.TextBox1.Text = text
            f.Text = Title
            ' Puts the caret at the start with no text selected.
            f.TextBox1.Select(0, 0)
            If showOKinButton Then f.cmdOK.Text = "OK"
            ' Applied after showOKinButton, so a given okButtonText wins over the plain "OK".
            If okButtonText IsNot Nothing Then f.cmdOK.Text = okButtonText
            If cancelButtonText IsNot Nothing Then f.cmdCancel.Text = cancelButtonText
            Dim res As DialogResult = f.ShowDialog()
            ' The result is kept in res before disposal, so the form can be released before the
            ' answer is tested.
            f.Dispose()
            If DialogResult.OK = res Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes vals into the first sheet of fileName, opened through openCreateWorkbook with True.
    ''' Returns False when a window for the file is found or the workbook can't be opened, and True
    ''' after the document is closed.
    ''' </summary>
    Public Shared Function ExcelAddToVals(ByVal fileName As String, ByVal vals As String(,), Optional ByVal omitHeader As Boolean = False) As Boolean
        If Not windowUtils.windowToFront(getFileNameOrPath(fileName, False, False), Nothing) Then

            Dim doc As SpreadsheetDocument = ExcelUtils.openCreateWorkbook(fileName, True)
            If doc IsNot Nothing Then
                Dim wbPart As WorkbookPart = doc.WorkbookPart
                ' Only the first sheet in workbook order is used; a workbook with no sheets throws
                ' ArgumentException.
                Dim targetSheet As Sheet = wbPart.Workbook.Descendants(Of Sheet)().FirstOrDefault()

                If targetSheet Is Nothing Then
                    Throw New ArgumentException("sheetName")
                End If
                Dim wsPart As WorksheetPart = wbPart.GetPartById(targetSheet.Id)
                ExcelUtils.setCellValues(vals, wbPart, wsPart, True, omitHeader, Nothing, False, Nothing, False, ":")

                doc.Close()
                Return True
            Else
                MsgBox("Unable to open file " & wrap(fileName, False, False, ",") & ". Aborting routine.")
                Return False
            End If

        Else
            MsgBox("File is already open. Please close and try again.")
            Return False
        End If
    End Function
    ''' <summary>
    ''' Makes the name end in the configured Excel suffix. Command.ExcelSuffix holds "unset" until
    ''' initExcelFileSuffix fills it on first use, after which the cached value is reused. With
    ''' suffix ".xlsx", "Rooms.xlsx" is cut at its last dot to "Rooms" and becomes "Rooms.xlsx"
    ''' again, and "Rooms" becomes "Rooms.xlsx".
    ''' </summary>
    Public Shared Function excelFileName(fname As String) As String
        Dim ext As String = Command.ExcelSuffix
        If ext = "unset" Then ext = initExcelFileSuffix() : Command.ExcelSuffix = ext

        If fname.ToLower.Contains(ext) Then
            fname = Left(fname, fname.LastIndexOf("."))
        End If
        Return fname & ext
    End Function

    ''' <summary>
    ''' Opens the file in its default application and returns True, or returns False when a window
    ''' for it is already up. With newFile it instead offers to delete an existing file after a
    ''' yes/no prompt.
    ''' </summary>
    Public Shared Function ExcelOpen(fname As String, Optional ByVal newFile As Boolean = False, Optional waitForClose As Boolean = False) As Boolean

        If Not windowUtils.windowToFront(getFileNameOrPath(fname, False, False), Nothing) Then
            ' Names with spaces are quoted through wrap so they stay one argument; stripQuote
            ' removes the quotes again for the File calls.
            If fname.Contains(" ") And Not fname.StartsWith("""") Then fname = wrap(fname, False, False, ",")
            If newFile Then
                If MsgBox("Delete " & fname, vbYesNo) = vbYes Then
                    If System.IO.File.Exists(stripQuote(fname)) Then

                        Try
                            System.IO.File.Delete(stripQuote(fname))


                        Catch e As Exception
                            MsgBox(e.Message)
                        End Try
                    End If
                End If

            Else
                openFileInDefApp(fname, waitForClose, False)
                Return True
            End If
        Else
            Return False
        End If

    End Function

    ''' <remarks> Replaces commandutils objects</remarks>
    Public Shared Function ExcelOpenCreate(fname As String, _
       Optional ByVal newFile As Boolean = False, _
       Optional ByVal open As Boolean = True) As Integer
        ' The Integer return type turns False into 0, so callers see 0 for an abort and 1 for
        ' success.
        If windowUtils.windowToFront(fname, Nothing) Then 'Use existing window
            MsgBox("The file " + wrap(fname, False, False, ",") + " is already open.")
            Return (False)
        End If
        ' "Prompt" asks the user for a file through browseForExcelFile; a Nothing reply ends with
        ' 0.
        If fname = "Prompt" Then
            fname = Utils.browseForExcelFile("Export", Nothing, False, "Select file", False, False, False)
            If fname Is Nothing Then Return (False)
        End If
        If fname.Contains(" ") And Not fname.StartsWith("""") Then fname = wrap(fname, False, False, ",")

        If newFile Then
            If IO.File.Exists(stripQuote(fname)) Then
                Dim foc As editOverwriteCancelForm = New editOverwriteCancelForm()
                foc.ShowDialog()
                ' The choice is read from the shared editOverwriteCancelForm.result: 2 opens the
                ' existing file and returns 0, 1 deletes and rebuilds it, 4 cancels with 0, and
                ' any other value falls through to return 1 with nothing done.
                Select Case editOverwriteCancelForm.result
                    Case 2      'if Open the existing file
                        openFileInDefApp(fname, False, False)
                        Return (False)
                    Case 1
                        'Overwrite
                        Try
                            IO.File.Delete(stripQuote(fname))

                        Catch e As Exception
                            MsgBox(e.Message)
                            Return False
                        End Try
                        ' After the delete, the file is rebuilt through ExcelWrite with no values,
                        ' then opened only when open is True.
                        ExcelWrite(fname, Nothing, Nothing, False, False, False, Nothing, True, False, True, Nothing, False, False, ":")
                        If open = True Then
                            openFileInDefApp(fname, False, False)
                        End If
                    Case 4
                        Return (False)
                End Select
            Else
                ExcelWrite(fname, Nothing, Nothing, False, False, False, Nothing, True, False, True, Nothing, False, False, ":")

                If open = True Then
                    openFileInDefApp(fname, False, False)
                End If
            End If
        Else
            If open = True Then
                openFileInDefApp(fname, False, False)
            End If
        End If
        Return 1

    End Function


    ''' <summary>
    ''' Returns the sheet as a String(,) indexed by row then column, or Nothing; filefailed is set
    ''' True when the file can't be read or the user aborts. checkColforVal chooses the filter
    ''' applied after reading, as described in the comment below.
    ''' </summary>
    Public Shared Function ExcelRead( _
       ByVal FileName As String, _
       Optional ByVal cols As Long = 0, _
       Optional ByVal rows As Long = 0, _
       Optional ByVal stopOnEmpty As Boolean = False, _
       Optional ByVal checkColforVal As Integer = -1, _
           Optional ByVal lookForVal As String = "", _
           Optional ByVal readValuesnotFormulas As Boolean = False, _
           Optional ByRef filefailed As Boolean = Nothing, _
       Optional ByVal rdOnly As Boolean = False,
                                  Optional selectSheet As Boolean = False, Optional shtMsg As String = "Select Sheet") As Object
        'checkcolforval = -1 no check >-1 location of columns to check for the val. -2 check across all columns

        If FileName.ToLower.Contains(".csv") Then
            ' A name containing ".csv" anywhere, in any case, is read by ExcelReadCSV, so rdOnly
            ' and sheet selection don't apply to it.
            Return ExcelReadCSV(FileName, 0, 0, stopOnEmpty, checkColforVal, lookForVal, filefailed)
        End If

        Dim loopcount As Integer = 0
' Gives the user one retry when the file is open elsewhere; on the second hit it fails without
' asking.
loop1:
        If windowUtils.windowToFront(getFileNameOrPath(FileName, False, False), "File " & FileName & " is already open. Please close file.") = True Then
            If loopcount = 0 Then
                If MsgBox("Try opening the file again?", vbYesNo).Equals(vbYes) Then
                    loopcount = 1 : GoTo loop1
                Else : filefailed = True : Return (Nothing)
                End If
            Else
                filefailed = True : Return (Nothing)
            End If




        End If
        Dim SheetName As String = Nothing
        Dim doc As SpreadsheetDocument
        Dim fs As FileStream = Nothing
        ' Without rdOnly the workbook is opened through openCreateWorkbook with False; with rdOnly
        ' it is read from a read-only FileStream opened as non-editable.
        If Not rdOnly Then
            If selectSheet Then
                Dim shts As List(Of Sheet) = ExcelUtils.getExcelSheets(FileName, Nothing)
                ' The picker appears only when there is more than one sheet. Names are joined with
                ' "}" for advancedErrorlogbox, a reply of "2" aborts, and the first cell of the
                ' parsed reply becomes the sheet name.
                If shts.Count > 1 Then
                    Dim newShts As String = ""
                    For Each sht As Sheet In shts
                        newShts &= sht.Name.Value & "}"
                    Next
                    Dim pushed As String = advancedErrorlogbox(newShts, shtMsg, "Select", ",", "}", "Sheet Name", True, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)
                    If pushed = "2" Then filefailed = True : Return (Nothing)
                    SheetName = stringToArray(pushed, False, "}", "{", -1, -1)(0, 0)
                    doc = ExcelUtils.openCreateWorkbook(FileName, False)
                Else
                    doc = ExcelUtils.openCreateWorkbook(FileName, False)
                End If
            Else
                doc = ExcelUtils.openCreateWorkbook(FileName, False)
            End If
        Else
            Try
                fs = New FileStream(FileName, FileMode.Open, FileAccess.Read)
                ' On failure doc stays Nothing, so control reaches the "Unable to open" branch
                ' below.
                doc = SpreadsheetDocument.Open(fs, False)
            Catch ex As Exception
                If fs IsNot Nothing Then fs.Dispose()
                filefailed = True
            End Try

        End If
        Dim vals As String(,)
        If doc IsNot Nothing Then
            Dim wbPart As WorkbookPart = doc.WorkbookPart
            Dim targetSheet As Sheet
            If SheetName Is Nothing Then
                targetSheet = wbPart.Workbook.Descendants(Of Sheet)().FirstOrDefault()
            Else
                ' A chosen sheet is looked up by name through getExcelSheets and its first match
                ' taken.
                targetSheet = ExcelUtils.getExcelSheets(wbPart, SheetName).First
            End If

            If targetSheet Is Nothing Then
                Throw New ArgumentException("sheetName")
            End If
            Dim wsPart As WorksheetPart = wbPart.GetPartById(targetSheet.Id)
            vals = ExcelUtils.getCellValuesAsArray(wbPart, wsPart, readValuesnotFormulas)
            doc.Close()
            ' The stream is disposed only after the document that reads from it is closed.
            If fs IsNot Nothing Then fs.Dispose()
        Else
            MsgBox("Unable to open file " & wrap(FileName, False, False, ",") & ". Aborting routine.")
            filefailed = True : Return (Nothing)
        End If

        ' For a column index of 0 or more, rows whose cell in that column contains lookForVal,
        ' ignoring case, are kept. A first pass counts matches so the result array has exact size,
        ' and a second copies them. With column cells "Door", "Wall" and "door frame" and
        ' lookForVal "door", two rows come back. No match returns Nothing without setting
        ' filefailed, and an empty lookForVal matches every row.
        If checkColforVal > -1 Then
            Dim rcount As Integer = 0
            For rowsx = 0 To vals.GetUpperBound(0) 'read through the cell values
                If vals(rowsx, checkColforVal).ToLower.Contains(lookForVal.ToLower) Then
                    rcount = rcount + 1
                End If
            Next
            If rcount = 0 Then Return (Nothing) 'no values returns go out,
            Dim newVals(rcount - 1, vals.GetUpperBound(1)) As String
            rcount = 0
            For rowsx = 0 To vals.GetUpperBound(0)
                If vals(rowsx, checkColforVal).ToLower.Contains(lookForVal.ToLower) Then
                    For i = 0 To vals.GetUpperBound(1)
                        newVals(rcount, i) = vals(rowsx, i)
                    Next
                    rcount = rcount + 1
                End If
            Next

            Return newVals
        ElseIf checkColforVal = -2 Then 'look for value in any cell for a row. 
            Dim rcount As Integer = 0
            For row = 0 To vals.GetUpperBound(0) 'read through the cell values
                For col = 0 To vals.GetUpperBound(1)
                    If vals(row, col).ToLower.Contains(lookForVal.ToLower) Then
                        rcount = rcount + 1
                        Exit For
                    End If
                Next
            Next
            If rcount = 0 Then Return (Nothing)
            Dim newVals(rcount - 1, vals.GetUpperBound(1)) As String
            rcount = 0
            For row = 0 To vals.GetUpperBound(0)
                For col = 0 To vals.GetUpperBound(1)
                    If vals(row, col).ToLower.Contains(lookForVal.ToLower) Then
                        For i = 0 To vals.GetUpperBound(1)
                            newVals(rcount, i) = vals(row, i)
                        Next
                        rcount = rcount + 1
                        Exit For
                    End If
                Next
            Next
            Return newVals
        Else
            ' Any other value, such as the default -1, returns every row unfiltered.
            Return vals
        End If

    End Function

    ''' <summary>
    ''' Loads the first sheet into a SortedList, using column 0 as key and column 1 as value; the
    ''' sheet must have exactly two columns.
    ''' </summary>
    Public Shared Function ExcelReadAsSortedList(ByVal FileName As String) As SortedList
        'cell(0) is key cell(1) is value.
        If windowUtils.windowToFront(getFileNameOrPath(FileName, False, False), Nothing) Then 'Use existing window
            MsgBox("File is already open. Please close and try again.")
            Return (Nothing)
        End If

        Dim doc As SpreadsheetDocument = ExcelUtils.openCreateWorkbook(FileName, False)

        Dim vals As String(,)
        If doc IsNot Nothing Then
            Dim wbPart As WorkbookPart = doc.WorkbookPart
            Dim targetSheet As Sheet = wbPart.Workbook.Descendants(Of Sheet)().FirstOrDefault()

            If targetSheet Is Nothing Then
                Throw New ArgumentException("sheetName")
            End If
            Dim wsPart As WorksheetPart = wbPart.GetPartById(targetSheet.Id)
            vals = ExcelUtils.getCellValuesAsArray(wbPart, wsPart, False)
            doc.Close()
        Else
            MsgBox("Unable to open file " & wrap(FileName, False, False, ",") & ". Aborting routine.")
            Return (Nothing)
        End If
        Dim maxRow As Long = vals.GetUpperBound(0)
        ' Anything but two columns is rejected. The first column is the key and the second the value.
        If vals.GetUpperBound(1) <> 1 Then
            MsgBox("Excel file must have two columns")
            doc.Close()
            Return (Nothing)
        End If
        Dim sl As New SortedList
        Dim i As Integer = 0
        Try
            For i = 0 To maxRow
                ' Rows with a blank key or value are skipped, and for a repeated key the first
                ' value is kept because later ones are never added.
                If Not String.IsNullOrWhiteSpace(vals(i, 0)) And Not String.IsNullOrWhiteSpace(vals(i, 1)) Then
                    If Not sl.Contains(vals(i, 0)) Then sl.Add(vals(i, 0), vals(i, 1))
                End If
            Next
        Catch e As Exception
            ' The message names the failing row index and its two cells; pairs added before the
            ' failure are still returned.
            MsgBox("Failed Excel read as sorted list:  " & e.Message & ": Row:" & i.ToString & "," & vals(i, 0) & "," & vals(i, 1))
        End Try
        ' May be empty when every row was blank or skipped.
        Return sl
    End Function

End Class
