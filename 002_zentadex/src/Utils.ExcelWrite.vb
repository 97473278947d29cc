' Moves tabular text between Excel worksheets and in-memory data through Excel COM automation: it
' reads a worksheet into a ListView, writes a ListView or a string array to a worksheet, and
' appends arrays below existing rows. Each workbook routine starts its own Excel.Application,
' opens or creates the file, and addresses cells through the first worksheet's UsedRange. It then
' saves, closes and hands the application to ExcelKill. ExcelKill finds Excel's window handle, and
' KillProcess ends the process that owns it. fileOverwrite supplies the yes/no prompt ExcelWrite
' uses before replacing a file.
Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices
Imports fenladex.fenladex
Imports System.Net.Mail
Imports ixvitec.ixvitec


Partial Public Class Utils

    ''' <summary>
    ''' mode False copies worksheet 1 into myListview, and mode True writes myListview into
    ''' worksheet 1. Returning Nothing from a Boolean function yields False.
    ''' </summary>
    Public Shared Function ExcelReadWriteListView(ByVal myListview As ListView, ByVal mode As Boolean, ByVal fileName As String, Optional ByVal overWrite As Boolean = False) As Boolean
        If fileName Is Nothing Then Return Nothing
        ' A missing file only matters when reading, because write mode creates the file below.
        If Dir(fileName) = "" And mode = False Then Return False
        Dim xlapp As New Excel.Application, xlwb As Excel.Workbook, xlwksht As Excel.Worksheet
        Dim i As Integer, j As Integer

        ' A known caption lets KillProcess find the window with FindWindow when no handle is
        ' passed.
        xlapp.Caption = "temp"

        If mode = False Then
            ' read from worksheet to listview

            Try
                ' Opens read-only with UpdateLinks 0. On failure the started Excel process is
                ' ended before the exception is rethrown, so no orphan instance is left.
                xlwb = xlapp.Workbooks.Open(fileName, 0, True)
            Catch ex As Exception
                ExcelKill(xlapp)
                Throw
            End Try
            If xlwb Is Nothing Then
                MsgBox("Unable to open file " & wrap(fileName, False, False, ",") & ". Aborting routine.")
                ExcelKill(xlapp)
                Return False
            End If
            xlwksht = xlwb.Worksheets(1)
            ' Cells on a Range are relative to its top-left corner. If the used data starts at B3,
            ' Cells(1, 1) is B3, so reading follows the data block, not A1.
            Dim shtRng As Excel.Range = xlwksht.UsedRange
            Dim nRows As Long = shtRng.Rows.Count
            Dim nCols As Long = shtRng.Columns.Count
            Dim lvItem As ListViewItem
            For i = 0 To nRows - 1
                Dim data As String
                data = shtRng.Cells(i + 1, 1).Value
                lvItem = New ListViewItem(data, 0)
                ' Only as many sheet columns as the ListView has are read. With 3 ListView
                ' columns, sheet columns 1–3 fill the item text and two subitems, and further
                ' sheet columns are ignored.
                For j = 1 To myListview.Columns.Count - 1
                    data = shtRng.Cells(i + 1, j + 1).Value
                    lvItem.SubItems.Add(data)
                Next
                myListview.Items.AddRange(New ListViewItem() {lvItem})
            Next i
        Else
            If Dir(fileName) = "" Then
                xlwb = xlapp.Workbooks.Add
                xlwb.SaveAs(fileName)
            Else
                xlwb = xlapp.Workbooks.Open(fileName, 0, False)
            End If
            xlwksht = xlwb.Worksheets(1)
            ' Without overWrite, cells beyond the ListView's rows and columns keep their old
            ' values. ClearContents removes values but keeps formatting.
            If overWrite = True Then
                xlwksht.Cells.ClearContents()
            End If
            ' UsedRange is taken after clearing, so writing starts at its top-left corner.
            Dim shtRng As Excel.Range = xlwksht.UsedRange
            For i = 0 To myListview.Items.Count - 1
                For j = 0 To myListview.Columns.Count - 1
                    ' SubItems(0) is the item's own text. Every item needs a subitem for each
                    ' column, or the index throws.
                    Dim data As String = myListview.Items(i).SubItems(j).Text
                    shtRng.Cells(i + 1, j + 1).Value = data
                Next j
            Next i
            ' Suppresses Excel's confirmation dialogs so Save cannot block on a prompt.
            xlapp.DisplayAlerts = False
            xlwb.Save()
        End If
        xlwb.Close()
        ExcelKill(xlapp)
        Return True
    End Function

    ''' <summary>
    ''' Val reads the leading number of the version string, so "15.0" gives 15. For versions below
    ''' 10 the handle stays zero, and KillProcess falls back to the caption lookup.
    ''' </summary>
    Public Shared Function ExcelKill(ByVal xlapp As Excel.Application) As Boolean
        Dim xlVer As String = xlapp.Version
        Dim hwnd As IntPtr = IntPtr.Zero
        If Val(xlVer) >= 10 Then
            hwnd = New IntPtr(xlapp.Parent.Hwnd)
        End If
        KillProcess(hwnd, xlapp.Caption)
    End Function

    ''' <summary>
    ''' Match is case-insensitive and by substring, so "excel" matches any process name containing
    ''' it. The first match returns True.
    ''' </summary>
    Public Shared Function chkProcessRunning(ByVal procName As String) As Boolean
        Dim processlist As Process()
        processlist = Process.GetProcesses()
        For Each theprocess As Process In processlist
            If theprocess.ProcessName.ToLower.Contains(procName.ToLower) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Shared Sub KillProcess(ByVal MainWindowHandle As IntPtr, ByVal Caption As String)
        ' MainWindowHandle is the Excel parent hWnd
        ' Caption is the caption of the Excel Application object
        SetLastError(0) ' clear any previous errors

        If (MainWindowHandle.Equals(IntPtr.Zero)) Then
            ' With a null class name, FindWindow matches on window title alone.
            MainWindowHandle = FindWindow(Nothing, Caption)
        End If
        If Not MainWindowHandle.Equals(IntPtr.Zero) Then
            Dim ProcessID As Integer
            GetWindowThreadProcessId(MainWindowHandle, ProcessID)

            ' With no owning process found, the window is ended directly, and a zero result from
            ' EndTask is raised as an error.
            If (ProcessID = 0) Then
                If EndTask(MainWindowHandle) = 0 Then
                    Throw New ApplicationException("Failed to close.")
                End If

            Else
                Dim myProc As Process = Process.GetProcessById(ProcessID)
                ' Asks the process to close first. Refresh updates HasExited, and Kill is used
                ' only if the process is still running.
                myProc.CloseMainWindow()
                myProc.Refresh()
                If Not myProc.HasExited Then
                    myProc.Kill()
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Returns True when the file is absent or the user answers Yes, so callers may proceed to
    ''' replace it.
    ''' </summary>
    Public Shared Function fileOverwrite(ByVal fname As String) As Boolean
        If File.Exists(fname) Then
            If MsgBox("Overwrite " & fname, vbYesNo) = vbYes Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

    Public Shared Function ExcelWrite(ByVal fileName As String, Optional ByVal vals As String(,) = Nothing, Optional ByVal header As String() = Nothing, _
                                    Optional ByVal overWrite As Boolean = False, _
                                    Optional ByVal append As Boolean = False, Optional ByVal gapAppend As Boolean = False, Optional ByVal boldItems As Object = Nothing, _
                                    Optional ByVal overWritePrompt As Boolean = True, Optional ByVal addQuoteForColons As Boolean = False) As Boolean
        Dim xlwb As Excel.Workbook = Nothing
        Dim xlapp As New Excel.Application, xlwksht As Excel.Worksheet
        Dim i As Int32, j As Int32
        Dim fileCreated As Boolean = False
        ' Strips quotes before Dir and File calls so a quoted path is found.
        fileName = stripQuote(fileName)
        Try
            ' If file doesn't exist try to create it first.
            If Dir(fileName) = "" Then
                xlwb = xlapp.Workbooks.Add
                xlwb.SaveAs(fileName)
                fileCreated = True
            Else
                ' overWrite deletes and recreates the file. If the prompt is declined, the
                ' existing workbook is opened and written over from row rn instead.
                If overWrite Then
                    If overWritePrompt Then
                        If fileOverwrite(fileName) Then
                            Try
                                File.Delete(fileName)
                                xlwb = xlapp.Workbooks.Add
                                xlwb.SaveAs(fileName)
                                fileCreated = True
                                Exit Try
                            Catch ex As Exception
                                MsgBox(ex.Message)
                                ExcelKill(xlapp)
                                Return False
                            End Try
                        Else
                            xlwb = xlapp.Workbooks.Open(fileName, 0, False)
                        End If
                    Else
                        Try
                            File.Delete(fileName)
                            xlwb = xlapp.Workbooks.Add
                            xlwb.SaveAs(fileName)
                            fileCreated = True
                        Catch ex As Exception
                            MsgBox(ex.Message)
                            ExcelKill(xlapp)
                            Return False
                        End Try
                    End If
                Else
                    xlwb = xlapp.Workbooks.Open(fileName, 0, False)
                End If
            End If
        Catch ex As Exception
            ' Only logged here. A workbook that failed to open or save is caught by the Nothing check below.
            writelog("Failed opening Excel file. " & vbCrLf & ex.StackTrace, "", False, False, False, False)
            xlwb = Nothing
        End Try

        If xlwb Is Nothing Then
            MsgBox("Unable to open file " & wrap(fileName, False, False, ",") & ". Aborting routine.")
            ExcelKill(xlapp)
            Return False
        End If
        xlwksht = xlwb.Worksheets(1)
        Dim shtRng As Excel.Range = xlwksht.UsedRange
        ' rn is the next sheet row to write, counted from the used range's top.
        Dim rn As Integer = 1
        If append Then
            If Not fileCreated Then
                If gapAppend = False Then
                    ' Appending only applies to a file that already existed. With 5 used rows, rn
                    ' becomes 6, or 7 with gapAppend leaving one blank row.
                    rn = xlwksht.UsedRange.Rows.Count + 1
                Else
                    rn = xlwksht.UsedRange.Rows.Count + 2
                End If
            End If
        End If
        ' A leading apostrophe makes Excel store the value as text, so "12:30" is not converted to
        ' a time. This step requires vals to be non-null with no Nothing elements.
        If addQuoteForColons Then
            For i = 0 To vals.GetUpperBound(0)
                For j = 0 To vals.GetUpperBound(1)
                    If vals(i, j).Contains(":") Then
                        vals(i, j) = "'" & vals(i, j)
                    End If
                Next
            Next
        End If
        ' The header fills row rn, and the data starts on the following row.
        If Not header Is Nothing Then
            For j = 0 To header.GetUpperBound(0)
                shtRng.Cells(rn, j + 1).Value = header(j)
            Next
            rn += 1
        End If
        If Not vals Is Nothing Then
            For i = 0 To UBound(vals, 1)
                For j = 0 To UBound(vals, 2)
                    ' vals(i, j) lands at row i + rn and column j + 1.
                    shtRng.Cells(i + rn, j + 1).Value = vals(i, j)
                Next
            Next i
        End If
        xlapp.DisplayAlerts = False
        xlwb.Save()
        xlwb.Close()
        ' Quit asks Excel to exit before ExcelKill ends any process still holding the window.
        xlapp.Quit()
        ExcelKill(xlapp)
        Return True
    End Function

    ''' <summary>
    ''' Appends vals below a workbook's existing used rows, creating the file if it is missing.
    ''' </summary>
    Public Shared Function ExcelAddToVals(ByVal fileName As String, ByVal vals As String(,), Optional ByVal omitHeader As Boolean = False) As Boolean
        Dim xlapp As New Excel.Application(), xlwb As Excel.Workbook
        Dim i As Int32, j As Int32
        Dim usedRangeAdd As Int32 = 1
        Dim newFile As Boolean = (Dir(fileName) = "")
        Try
            If newFile Then
                xlwb = xlapp.Workbooks.Add
                xlwb.SaveAs(fileName)
            Else
                xlwb = xlapp.Workbooks.Open(fileName, 0, False)
            End If
        Catch ex As Exception
            writelog("Failed to open Excel file " & wrap(fileName, False, False, ",") & vbCrLf & ex.StackTrace, "", False, False, False, False)
            ExcelKill(xlapp)
            Return False
        End Try

        If xlwb Is Nothing Then
            MsgBox("Unable to open file " & wrap(fileName, False, False, ",") & ". Aborting routine.")
            ExcelKill(xlapp)
            Return False
        End If
        Dim shtRng As Excel.Range = xlwb.Worksheets(1).UsedRange
        Dim nRows As Long = shtRng.Rows.Count
        ' A fresh workbook's UsedRange still reports one row (A1), so nRows is zeroed to start
        ' writing at row 1.
        If newFile Then nRows = 0
        Dim nCols As Long = shtRng.Columns.Count
        Dim lvItem As ListViewItem
        Dim iStart As Int32 = 0
        ' omitHeader skips vals row 0 and drops the one-row offset so vals row 1 lands directly
        ' after existing data. With 10 used rows, vals(0) goes to row 11 without omitHeader, and
        ' vals(1) goes to row 11 with it.
        If omitHeader Then
            iStart = 1
            usedRangeAdd = 0
        End If
        For i = iStart To UBound(vals, 1)
            For j = 0 To UBound(vals, 2)
                shtRng.Cells(i + usedRangeAdd + nRows, j + 1).Value = vals(i, j)
            Next j
        Next i
        xlapp.DisplayAlerts = False
        xlwb.Save()
        xlwb.Close()
        xlapp.Quit()
        ExcelKill(xlapp)
        Return True

    End Function


End Class
