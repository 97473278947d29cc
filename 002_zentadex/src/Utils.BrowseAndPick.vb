' Moves data between the program and Excel workbooks, lets the user pick or browse for files,
' folders and list entries, and fills ListView controls from delimited text. Each Excel routine
' starts its own Excel.Application, works on the first worksheet's UsedRange, then saves or closes
' the workbook and passes the application to ExcelKill on every exit path. The browse routines
' return the chosen path, or Nothing when the user cancels. The file and folder routines take
' their default folder from command.arTemp.
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices

Partial Public Class Utils

#Region "Excel Reading & writing"

    ''' <summary>
    ''' Appends vals below the used rows of the first worksheet, one value per row, creating and
    ''' saving a new workbook when fileName does not exist. Returns False if the workbook cannot be
    ''' opened.
    ''' </summary>
    Public Shared Function ExcelAddToValsOneLine(ByVal fileName As String, ByVal vals() As String) As Boolean
        Dim xlsApp = New Excel.Application
        Dim xlsWB As Excel.Workbook
        Dim xlsSht As Excel.Worksheet
        Dim xlRng As Excel.Range
        Dim eF As Integer
        Dim i As Long
        Dim lastRow As Long
        If Dir(fileName) = "" Then
            xlsWB = xlsApp.Workbooks.Add
            xlsWB.SaveAs(fileName)
        Else
            Try
                xlsWB = xlsApp.Workbooks.Open(fileName)
            Catch ex As Exception
                writelog("Failed to open Excel file " & wrap(fileName) & vbCrLf & ex.StackTrace)
                xlsApp.Quit()
                ExcelKill(xlsApp)
                Return False
            End Try
        End If
        If xlsWB Is Nothing Then
            MsgBox("Unable to open file " & wrap(fileName) & ". Aborting routine.")
            xlsApp.Quit()
            ExcelKill(xlsApp)
            Return False
        End If
        ' Range indexes are relative to the UsedRange's top-left cell. With 5 used rows and three
        ' values, the values land in rows 6, 7 and 8. An empty sheet reports one used row, so
        ' writing starts at row 2.
        xlsSht = xlsWB.Worksheets(1)
        xlRng = xlsSht.UsedRange
        lastRow = xlRng.Rows.Count
        Dim nCols As Long = xlRng.Columns.Count
        For eF = 0 To UBound(vals)
            ' i is never assigned, so it stays 0 and every value goes into the first column of the
            ' range.
            xlRng(eF + 1 + lastRow, i + 1).Value = vals(eF)
        Next eF
        ' Turning alerts off before Save keeps Excel from raising prompts in the hidden instance
        ' while the file is written.
        xlsApp.DisplayAlerts = False
        xlsWB.Save()
        xlsWB.Close()
        xlsApp.Quit()
        ExcelKill(xlsApp)
        Return True
    End Function

    ''' <summary>
    ''' For each row of vals, searches the used range of the first worksheet for the value in column
    ''' index 2 and deletes the whole row of the first match. A missing file or a workbook that
    ''' fails to open shows a message and returns False.
    ''' </summary>
    Public Shared Function ExcelRemoveFromVals(ByVal fileName As String, ByVal vals(,) As String) As Boolean
        Dim xlsApp = New Excel.Application
        Dim xlsWB As Excel.Workbook
        Dim xlsSht As Excel.Worksheet
        Dim xlRng As Excel.Range
        Dim eF As Integer

        If Dir(fileName) = "" Then
            MsgBox("file " & fileName & " does not exist.")
            xlsApp.Quit()
            ExcelKill(xlsApp)
            Return False
        End If

        Try
            xlsWB = xlsApp.Workbooks.Open(fileName)
        Catch ex As Exception
            writelog("Failed to open " & wrap(fileName) & vbCrLf & ex.StackTrace)
        End Try
        If xlsWB Is Nothing Then
            MsgBox("Unable to open file " & wrap(fileName) & ". Aborting routine.")
            xlsApp.Quit()
            ExcelKill(xlsApp)
            Return False
        End If

        xlsSht = xlsWB.Worksheets(1)
        xlRng = xlsSht.UsedRange
        Dim lastRow As Long = xlRng.Rows.Count
        Dim nCols As Long = xlRng.Columns.Count
        ' UBound(vals) is the upper bound of the first dimension, so each row of vals is processed
        ' once. Deleting a row shifts later rows up, but the next Find searches again.
        For eF = 0 To UBound(vals)
            Dim fnd = xlRng.Find(vals(eF, 2))
            If Not fnd Is Nothing Then
                fnd.EntireRow.Delete()
            End If
        Next eF

        xlsApp.DisplayAlerts = False
        xlsWB.Save()
        xlsWB.Close()
        xlsApp.Quit()
        ExcelKill(xlsApp)
        Return True
    End Function

    ''' <summary>
    ''' Reads a two-column sheet into a SortedList mapping the first column's text to the second's.
    ''' Returns Nothing when the file is missing, can't be opened or has more than two used columns.
    ''' </summary>
    Public Shared Function ExcelReadAsSortedList(ByVal FileName As String) As SortedList
        Dim xlsApp = New Excel.Application
        Dim xlsWB As Excel.Workbook

        If Dir(FileName) = "" Then
            xlsApp.Quit()
            ExcelKill(xlsApp)
            Return Nothing
        End If
        xlsWB = xlsApp.Workbooks.Open(FileName)
        If xlsWB Is Nothing Then
            Try
                xlsWB = xlsApp.Workbooks.Open(FileName)
            Catch ex As Exception
                writelog("Failed to open Excel file " & wrap(FileName) & vbCrLf & ex.StackTrace)
                xlsApp.Quit()
                ExcelKill(xlsApp)
                Return Nothing
            End Try
        End If

        Dim xlsSht As Excel.Worksheet = xlsWB.Worksheets(1)

        'Select myExcelRange
        Dim xlRng As Excel.Range = xlsSht.UsedRange

        Dim lastRow As Long = xlRng.Rows.Count
        ' A wider sheet is rejected outright rather than read partially.
        If xlRng.Columns.Count > 2 Then
            MsgBox("Excel file can only have two columns")
            xlsWB.Close()
            xlsApp.Quit()
            ExcelKill(xlsApp)
            Return Nothing
        End If
        Dim myL As New SortedList
        Dim i As Integer
        Try
            For i = 0 To (lastRow - 1)
                ' Rows where either cell is blank or whitespace are skipped. A repeated key keeps
                ' the value from its first row.
                If Not String.IsNullOrWhiteSpace(Convert.ToString(xlRng(i + 1, 1).value)) And
                    Not String.IsNullOrWhiteSpace(Convert.ToString(xlRng(i + 1, 2).value)) Then
                    If Not myL.Contains(xlRng(i + 1, 1).value.ToString) Then
                        myL.Add(xlRng(i + 1, 1).value.ToString, xlRng(i + 1, 2).value.ToString)
                    End If
                End If
            Next i
        Catch ex As Exception
            ' Row is the zero-based loop index, one less than the sheet row. After an error the
            ' entries read so far are still returned.
            MsgBox(String.Concat({"Failed Excel read as sorted list:  ", ex.Message, ": Row:", i.ToString,
                ",", Convert.ToString(xlRng(i + 1, 1).value), ",", Convert.ToString(xlRng(i + 1, 2).value)}))
        End Try

        xlsWB.Close()
        xlsApp.Quit()
        ExcelKill(xlsApp)

        Return myL
    End Function

#End Region

    ''' <summary>
    ''' Accepts "y", "yes", "true", "1" and "t" in any letter case. Null, empty and anything else
    ''' give False.
    ''' </summary>
    Public Shared Function isTrue(ByVal str As String) As Boolean
        If String.IsNullOrEmpty(str) Then Return False
        Select Case str.ToLower
            Case "y", "yes", "true", "1", "t"
                Return True
            Case Else
                Return False
        End Select
    End Function

#Region "forms"

    ''' <summary>
    ''' Shows openRegenForm modally, hiding the Excel and Regen buttons as requested. It then
    ''' returns the shared result field that the form class holds after the dialog closes.
    ''' </summary>
    Public Shared Function getOpenRegenResponse( _
                            Optional ByVal includeRegenCmd As Boolean = True, _
                            Optional ByVal includeExcelOpenCmd As Boolean = False) As Integer
        Dim ofm = New openRegenForm
        If Not includeExcelOpenCmd Then
            ofm.cmdExcel.Visible = False
        End If
        If Not includeRegenCmd Then
            ofm.cmdRegen.Visible = False
        End If
        ofm.ShowDialog()
        Return openRegenForm.result
    End Function

    ''' <summary>
    ''' Same pattern as getOverwriteMergeResponse's sibling: the answer is read from the form
    ''' class's shared result after ShowDialog returns.
    ''' </summary>
    Public Shared Function getOverwriteMergeResponse() As Integer
        Dim ofm = New overwriteMergeForm
        ofm.ShowDialog()
        Return overwriteMergeForm.result
    End Function

    ''' <summary>
    ''' Takes entries joined by vbCrLf. Given "a" &amp; vbCrLf &amp; "b" &amp; vbCrLf, Split yields
    ''' "a", "b", "", so the loop below lists only a and b.
    ''' </summary>
    Public Shared Function mypickList(ByVal ents As String) As String
        Dim dlg = New pickList
        Dim dvals = Split(ents, vbCrLf)
        ' A single entry, with or without a trailing vbCrLf, or a second piece that is empty, is
        ' returned without showing the dialog.
        If UBound(dvals) = 0 OrElse dvals(1) = "" Then
            Return dvals(0)
        Else
            ' The loop stops one short of the last piece, which is expected to be the empty text
            ' after a trailing vbCrLf.
            For i As Integer = 0 To UBound(dvals) - 1
                Dim lvl = New ListViewItem(dvals(i).ToString, 0)
                dlg.lvGen.Items.AddRange(New ListViewItem() {lvl})
            Next i
            dlg.lvGen.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            ' Returns the text of the first selected item. If the dialog is not closed with OK,
            ' the function falls through and returns Nothing.
            If DialogResult.OK = dlg.ShowDialog() Then
                Return dlg.lvGen.SelectedItems.Item(0).SubItems.Item(0).Text
            End If
        End If
    End Function


    ''' <summary>
    ''' Array form: every element is listed, a one-element array is returned without a dialog, and
    ''' any result other than OK gives Nothing.
    ''' </summary>
    Public Shared Function mypickList(ByVal ents() As String) As String
        Dim dlg = New pickList
        Dim dvals = ents
        If dvals.GetUpperBound(0) = 0 Then
            Return dvals(0)
        Else
            For i As Integer = 0 To UBound(dvals)
                Dim lvl = New ListViewItem(dvals(i).ToString, 0)
                dlg.lvGen.Items.AddRange(New ListViewItem() {lvl})
            Next i
            dlg.lvGen.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            If DialogResult.OK = dlg.ShowDialog() Then
                Return dlg.lvGen.SelectedItems.Item(0).SubItems.Item(0).Text
            Else
                Return Nothing
            End If
        End If
    End Function

#End Region

#Region "Browse For Files & folders"

    '===============================================

    Public Shared Function browseForExcelFile(Optional ByVal filename As String = Nothing, Optional ByVal folder As String = Nothing, _
                            Optional ByVal fileTypeisCSV As Boolean = False, Optional ByVal message As String = "Select file",
                            Optional overWritePrompt As Boolean = False, Optional openExistingFile As Boolean = False) As String

        ' The folder falls back to command.arTemp only when no folder is given and filename
        ' carries no path. For non-CSV files the name is first passed through excelFileName.
        If folder Is Nothing AndAlso (filename Is Nothing OrElse Not filename.Contains("\")) Then folder = command.arTemp
        If filename IsNot Nothing And Not fileTypeisCSV Then filename = excelFileName(filename)
        If filename Is Nothing Then filename = ""

        Dim fnm As String = filename
        Dim fld As String = folder

        'if filename includes a path... strip it out
        If filename.Contains("\") Then
            fnm = getFileNameOrPath(filename)
            fld = getFileNameOrPath(filename, 1)
        End If

        ' openExistingFile picks an OpenFileDialog. Otherwise a SaveFileDialog is used, and
        ' overWritePrompt applies only to that save dialog.
        If openExistingFile Then
            Dim myDlg = New OpenFileDialog
            myDlg.InitialDirectory = fld
            myDlg.FileName = fnm
            If fileTypeisCSV Then
                myDlg.Filter = "Excel Files (*.csv)|*.csv|All files (*.*)|*.*"
            Else
                ' The filter is chosen by whether the name contains "xlsx" anywhere. Any other
                ' name, including an empty one, gets the .xls filter.
                If fnm.Contains("xlsx") Then
                    myDlg.Filter = "Excel Files (*.xlsx)|*.xlsx|All files (*.*)|*.*"
                Else
                    myDlg.Filter = "Excel Files (*.xls)|*.xls|All files (*.*)|*.*"
                End If
            End If
            ' Any result other than Cancel returns the chosen path. Cancel falls through to the
            ' Nothing at the end.
            If myDlg.ShowDialog() <> DialogResult.Cancel Then
                Return myDlg.FileName
            End If
        Else
            Dim myDlg = New SaveFileDialog
            myDlg.InitialDirectory = fld
            myDlg.FileName = fnm
            myDlg.OverwritePrompt = overWritePrompt
            If fileTypeisCSV Then
                myDlg.Filter = "Excel Files (*.csv)|*.csv|All files (*.*)|*.*"
            Else
                If fnm.Contains("xlsx") Then
                    myDlg.Filter = "Excel Files (*.xlsx)|*.xlsx|All files (*.*)|*.*"
                Else
                    myDlg.Filter = "Excel Files (*.xls)|*.xls|All files (*.*)|*.*"
                End If
            End If
            If myDlg.ShowDialog() <> DialogResult.Cancel Then
                Return myDlg.FileName
            End If
        End If

        Return Nothing
    End Function

    '==============================================================================================

    Public Shared Function addSlashtoFolder(ByVal folder As String) As String
        ' A Nothing or empty folder gives "\", since that text does not end with "\\".
        Dim folderSlash As String = folder & "\"
        ' Adds a trailing backslash unless that would produce "\\". "C:\data" becomes "C:\data\",
        ' and "C:\data\" is returned as is. A UNC path such as "\\server\share" becomes
        ' "\\server\share\".
        If folderSlash.EndsWith("\\") Then
            Return folder
        Else
            Return folderSlash
        End If
    End Function

    '===============================================

    Public Shared Function browseForFolder(ByVal foldName As String, Optional ByVal promptString As String = "Select the folder to be used") As String

        ' Opens at foldName and returns the chosen path only on OK. Otherwise it returns Nothing.
        Dim myDlg = New FolderBrowserDialog
        myDlg.Description = promptString
        myDlg.SelectedPath = foldName
        If myDlg.ShowDialog() = DialogResult.OK Then
            Return myDlg.SelectedPath
        End If

        Return Nothing
    End Function
    '===============================================

    Public Shared Function browseForFile(ByVal filename As String, ByVal folder As String, _
                            Optional ByVal message As String = "Select file", _
                            Optional ByVal openExistingFile As Boolean = False, Optional ByVal overWritePrompt As Boolean = False, _
                            Optional ByVal filetype As String = "Text", Optional ByVal suffix As String = "txt") As String

        ' Unlike browseForExcelFile, the name is used as given, with no extension handling.
        If filename Is Nothing Then filename = ""
        If folder Is Nothing And Not filename.Contains("\") Then folder = command.arTemp

        Dim fnm As String = filename
        Dim fld As String = folder

        'if filename includes a path... strip it out
        If filename.Contains("\") Then
            fnm = getFileNameOrPath(filename)
            fld = getFileNameOrPath(filename, 1)
        End If

        If openExistingFile Then
            Dim myDlg = New OpenFileDialog
            myDlg.InitialDirectory = fld
            myDlg.FileName = fnm
            ' With the defaults the filter is "Text(*.txt)|*.txt|All files (*.*)|*.*".
            myDlg.Filter = (filetype & "(*." & suffix & ")|*." & suffix & "|All files (*.*)|*.*")
            If myDlg.ShowDialog() <> DialogResult.Cancel Then
                Return myDlg.FileName
            End If
        Else
            Dim myDlg = New SaveFileDialog
            myDlg.InitialDirectory = fld
            myDlg.FileName = fnm
            myDlg.OverwritePrompt = overWritePrompt
            myDlg.Filter = (filetype & "(*." & suffix & ")|*." & suffix & "|All files (*.*)|*.*")
            If myDlg.ShowDialog() <> DialogResult.Cancel Then
                Return myDlg.FileName
            End If
        End If

        Return Nothing
    End Function
#End Region


    ''' <summary>
    ''' Returns the first run of characters that are digits, '-', '.' or '+' after trimming, or "0"
    ''' when the input is blank or has no such character. The run is not checked for being a valid
    ''' number, so "1-2" comes back whole.
    ''' </summary>
    Public Shared Function trimStringtoNumber(ByVal str As String) As String
        If String.IsNullOrWhiteSpace(str) Then Return "0"
        str = str.Trim
        Dim num0 As Integer = -1
        Dim num1 As Integer = str.Length
        Dim n As Integer = 0
        For Each c As Char In str
            Dim val As Integer = Asc(c)
            ' ASCII 48 to 57 are '0' to '9'; 45, 46 and 43 are '-', '.' and '+'.
            If (val >= 48 And val <= 57) Or val = 45 Or val = 46 Or val = 43 Then
                If num0 = -1 Then num0 = n
            Else
                If num0 <> -1 Then
                    ' For "abc-12.5kg", the run starts at index 3 ('-') and the 'k' at index 8
                    ' ends it, so Mid(str, 4, 5) returns "-12.5".
                    num1 = n - 1
                    Return Mid(str, num0 + 1, num1 - num0 + 1)
                End If
            End If
            n = n + 1
        Next c
        If num0 = -1 Then Return "0"
        ' A run that reaches the end keeps num1 at the string length; Mid clamps the count, so the
        ' rest of the string is returned.
        Return Mid(str, num0 + 1, num1 - num0 + 1)
    End Function


#Region "List View Functions"
    '=================================================================================================================

    Public Shared Function ListViewStuffer(ByVal impList As String, ByRef lView As ListView, Optional ByVal NoClear As Boolean = False,
                                    Optional ByVal sep1 As String = vbCrLf, Optional ByVal sep2 As String = ",", Optional fit As Boolean = False) As Boolean
        ' Each piece split on sep1 becomes a ListViewItem whose fields, split on sep2, fill the
        ' text and subitems. The list is cleared first unless NoClear is set.
        Dim impLts As String() = Split(impList, sep1)
        If Not NoClear Then
            lView.Items.Clear()
        End If
        If impLts IsNot Nothing Then
            ' The last piece is skipped, as it is expected to follow a trailing sep1. "a,1" &
            ' vbCrLf & "b,2,x" & vbCrLf adds two rows, and the second needs three columns.
            For i As Integer = 0 To UBound(impLts) - 1
                Try
                    Dim impValues = Split(impLts(i), sep2)
                    Dim alvl = New ListViewItem(impValues(0).ToString, 0)
                    Dim k As Integer = UBound(impValues) + 1
                    ' Columns are added unnamed until there is one per field, so longer rows widen
                    ' the view.
                    While k > lView.Columns.Count
                        lView.Columns.Add("")
                    End While
                    For m As Integer = 1 To UBound(impValues)
                        alvl.SubItems.Add(impValues(m).ToString)
                    Next m
                    ' A row that throws is dropped silently and the remaining rows are still
                    ' added.
                    lView.Items.AddRange(New ListViewItem() {alvl})
                Catch ex As Exception
                End Try
            Next i
        End If

        ' Fitting sizes each column to its content, then makes the list 50 pixels and its form 100
        ' pixels wider than the total column width. The function returns True whatever happened to
        ' individual rows.
        If fit Then
            For i As Integer = 0 To lView.Columns.Count - 1
                lView.Columns(i).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
            Next i
            Dim width As Integer = 0
            For i As Integer = 0 To lView.Columns.Count - 1
                width += lView.Columns(i).Width
            Next i
            lView.Width = width + 50
            lView.FindForm.Width = width + 100
        End If
        Return True
    End Function

#End Region

End Class
