' Shared settings and helpers for the add-in: path and status fields, registry settings through
' GetSetting and SaveSetting, moving entries between WinForms list boxes, Excel interop, launching
' Excel or Notepad through Shell, and packing strings or structures into byte arrays. ExcelSuffix
' holds "unset" until excelFileName first needs it, when initExcelFileSuffix starts Excel once to
' pick the extension and caches it for every later call. Each method that creates an
' Excel.Application quits it and hands it to ExcelKill itself, so no Excel instance is shared
' between calls. The list box, combo box and progress helpers work on controls the caller passes
' in and keep no state of their own.
Imports Microsoft.Office
Imports System.IO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Partial Public Class Utils

    'file management
    Public Shared arInstall As String = "" 'ZentaDex Root folder. Comes from registry
    Public Shared arFamilies As String = "" 'Root families folder. Comes from registry
    Public Shared arIcons As String = "" 'ZentaDex icon folder
    Public Shared arData As String = "" 'ZentaDex data folder
    ''' <summary>
    ''' Temp and log folders start at the system temp path, so they are usable before the registry
    ''' folders are loaded.
    ''' </summary>
    Public Shared arTemp As String = Path.GetTempPath() 'ZentaDex temporary files folder
    Public Shared arLogfolder As String = Path.GetTempPath() 'ZentaDex log files folder
    Public Shared arHelpFile As String = "" 'zentaDex help file
    Public Shared arSharedParsFile As String = ""  'location of zentaDex shared parameter file, used to create a local copy if remote one is selected
    Public Shared userSharedParsFile As String = ""

    Public Shared RevitVersion As String = "13"
    Public Shared arVer As String = "ZentaDex."
    Public Shared registryStore As String = "ZentaDex"
    Public Shared zentadexTab As String = "ZentaDex"
    ''' <summary>
    ''' The "unset" value is what excelFileName checks before starting Excel to choose an extension,
    ''' so resetting it to "unset" forces a fresh check.
    ''' </summary>
    Public Shared ExcelSuffix As String = "unset"
    Public Shared catsInitialised As Boolean = False

    'status infoS
    Public Shared revitUserName As String
    Public Shared authlevel As Integer
    Public Shared computerName As String
    Public Shared licenseFile As String
    Public Shared licenseExpiry As DateTime
    Public Shared requestFile As String
    Public Shared borrowFile As String
    Public Shared borrowLockFile As String
    Public Shared dllVersion As String
    Public Shared netLicenseFolder As String
    Public Shared UserInfo As String
    Public Const tmpLPar As String = "TempLPar_ZentaDex"

    'log file
    Public Shared userAddins(,) As String
    Public Shared Abort As Boolean

    'bigfont table
    Private Shared Property firstAddress() As String

    ''' <summary>
    ''' FindWindow is bound to the ANSI export FindWindowA, so both string arguments are marshalled
    ''' as ANSI text.
    ''' </summary>
    Public Declare Function EndTask Lib "user32.dll" (ByVal hWnd As IntPtr) As Integer
    Public Declare Function FindWindow Lib "user32.dll" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Public Declare Function GetWindowThreadProcessId Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    Public Declare Function SetLastError Lib "kernel32.dll" (ByVal dwErrCode As Integer) As IntPtr

    ''' <summary>
    ''' With op False, reads regname under registryStore\appname into vname, or defval when the
    ''' setting is absent; with op True, writes vname, first replacing Nothing with "" so
    ''' SaveSetting gets a string. On Error Resume Next swallows any failure, so a failed read
    ''' leaves vname as it was.
    ''' </summary>
    Public Shared Sub getSetStrVar(ByVal appname As String, ByRef vname As Object, ByVal regname As String, ByVal op As Boolean,
                                   Optional ByVal defval As Object = "")
        On Error Resume Next
        If op = False Then
            vname = GetSetting(registryStore, appname, regname, defval)
        Else
            If vname Is Nothing Then vname = ""
            SaveSetting(registryStore, appname, regname, vname)
        End If
    End Sub

    ''' <summary>
    ''' The match ignores case because both sides are lowered, and each item is lowered through late
    ''' binding, so the items must be strings. An empty list box gives False.
    ''' </summary>
    Public Shared Function listBoxContains(lb As ListBox, val As String) As Boolean
        Dim i As Integer
        val = val.ToLower

        For i = 0 To lb.Items.Count - 1
            If lb.Items(i).tolower = val Then
                listBoxContains = True
                Exit Function
            End If
        Next i
        listBoxContains = False
    End Function

    ''' <summary>
    ''' Copies the selected entries of lbFrom into lbTo, skipping any entry lbTo already holds by a
    ''' case-insensitive match, then removes them from lbFrom unless keepSelected is set. The
    ''' function always returns Nothing.
    ''' </summary>
    Public Shared Function listBoxtolistBox(ByRef lbFrom As ListBox, ByRef lbTo As ListBox, Optional All As Boolean = False,
                                            Optional keepSelected As Boolean = False, Optional join As Boolean = False,
                                            Optional joinChar As String = "|")

        ' This check runs before All selects everything, so All alone does not satisfy the
        ' two-item rule for a join.
        If join = True And lbFrom.SelectedItems.Count < 2 Then
            MsgBox("You must have at least two items selected to join parameters")
            listBoxtolistBox = Nothing
            Exit Function
        End If

        If All Then
            Dim y As Integer
            For y = 0 To lbFrom.Items.Count - 1
                lbFrom.SelectedItems.Add(lbFrom.Items(y))
            Next
        End If

        Dim insertPos As Integer = -1
        ' When lbTo has a selection, new entries go in at its first selected index; otherwise they
        ' are appended.
        If lbTo.SelectedItems.Count > 0 Then insertPos = lbTo.SelectedIndices(0)

        ' A join makes one entry from all selected items, so selecting "Width" and "Height" with
        ' "|" adds "Width|Height"; it is added only if lbTo lacks it.
        If join = True Then
            Dim val As String = ""
            Dim x As Integer
            For x = 0 To lbFrom.SelectedItems.Count - 1
                val += lbFrom.SelectedItems(x) & joinChar
            Next
            val = val.TrimEnd(joinChar)
            If Not listBoxContains(lbTo, val) Then
                If insertPos >= 0 Then
                    lbTo.Items.Insert(insertPos, val)
                Else
                    lbTo.Items.Add(val)
                End If
            End If
        ElseIf insertPos >= 0 Then
            ' Walking the selection from last to first and inserting each at the same index leaves
            ' the moved entries in their original order above the selected row.
            For x As Integer = lbFrom.SelectedItems.Count - 1 To 0 Step -1

                Dim val As String = lbFrom.SelectedItems(x)
                ' A joined entry is split back into its trimmed parts, so "Width & Height" adds
                ' "Width" and "Height" as two entries. "&" is tested first, so an entry holding
                ' both separators is split only on "&".
                If val.Contains("&") Then
                    Dim bits() As String = Split(val, "&")
                    Dim b As Integer
                    For b = 0 To bits.GetUpperBound(0)
                        If Not listBoxContains(lbTo, bits(b).Trim) Then lbTo.Items.Insert(insertPos, bits(b).Trim)
                    Next
                ElseIf val.Contains("|") Then
                    Dim bits() As String = Split(val, "|")
                    Dim b As Integer
                    For b = 0 To bits.GetUpperBound(0)
                        If Not listBoxContains(lbTo, bits(b).Trim) Then lbTo.Items.Insert(insertPos, bits(b).Trim)
                    Next
                ElseIf Not listBoxContains(lbTo, val) Then
                    lbTo.Items.Insert(insertPos, val)
                End If
            Next
        Else
            For x As Integer = 0 To lbFrom.SelectedItems.Count - 1

                Dim val As String = lbFrom.SelectedItems(x)
                If val.Contains("&") Then
                    Dim bits() As String = Split(val, "&")
                    Dim b As Integer
                    For b = 0 To bits.GetUpperBound(0)
                        If Not listBoxContains(lbTo, bits(b).Trim) Then lbTo.Items.Add(bits(b).Trim)
                    Next
                ElseIf val.Contains("|") Then
                    Dim bits() As String = Split(val, "|")
                    Dim b As Integer
                    For b = 0 To bits.GetUpperBound(0)
                        If Not listBoxContains(lbTo, bits(b).Trim) Then lbTo.Items.Add(bits(b).Trim)
                    Next
                ElseIf Not listBoxContains(lbTo, val) Then
                    lbTo.Items.Add(val)
                End If
            Next
        End If
        'remove items from list
        Dim t As Integer
        ' Removal goes from the highest index so lower indices stay valid. Selected items leave
        ' lbFrom even when lbTo already had them, unless keepSelected keeps them there, selected.
        For t = lbFrom.SelectedIndices.Count - 1 To 0 Step -1
            If Not keepSelected Then lbFrom.Items.RemoveAt(lbFrom.SelectedIndices(t))
        Next t

        If Not keepSelected Then lbFrom.SelectedItems.Clear()
        Return Nothing
    End Function
    ''' <summary>
    ''' Starts a new Excel instance only to read its version: a version below 12 gives ".xls",
    ''' otherwise ".xlsx". If the version cannot be read, the failure is logged and ".xlsx" is kept.
    ''' </summary>
    Public Shared Function initExcelFileSuffix() As String
        Dim xls As Microsoft.Office.Interop.Excel.Application = New Excel.Application
        Dim exSuffix As String = ".xlsx"
        If xls IsNot Nothing Then
            Try
                If xls.Version < 12 Then exSuffix = ".xls"
            Catch ex As Exception
                Utils.writelog("initExcelFileSuffix had issues" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False)
            End Try
        End If

        ' Excel is quit and passed to ExcelKill on every path, since this instance exists only for
        ' the version check.
        xls.Quit()
        ExcelKill(xls)
        Return exSuffix
    End Function
    ''' <summary>
    ''' Strips a recognised extension and appends the cached Excel one, so "report.csv" becomes
    ''' "report.xlsx" when Excel is version 12 or later. A name with any other extension keeps it,
    ''' so "data.txt" becomes "data.txt.xlsx".
    ''' </summary>
    Public Shared Function excelFileName(fname As String) As String
        If ExcelSuffix = "unset" Then ExcelSuffix = initExcelFileSuffix()
        Dim exSuffix As String = ExcelSuffix

        ' The test looks for these extensions anywhere in the name, and the cut is made at the
        ' last dot.
        If fname.ToLower.Contains(".xlsx") Or fname.ToLower.Contains(".xls") Or fname.ToLower.Contains(".csv") Then
            fname = Left(fname, fname.LastIndexOf("."))
        End If
        Return fname & exSuffix
    End Function
    ''' <summary>
    ''' Returns two strings: the size in megabytes with three decimals and the last write time as
    ''' day/month/year with a 12-hour clock. A file of 1,572,864 bytes gives "1.500" in the current
    ''' culture's number format. A missing file gives "File not found" and "".
    ''' </summary>
    Public Shared Function getFileSizeandWriteTime(fullPath As String) As String()
        Dim afarr(1) As String
        If Not System.IO.File.Exists(fullPath) Then
            afarr(0) = "File not found"
            afarr(1) = ""
            Return afarr
        Else
            Dim finfo As System.IO.FileInfo = New System.IO.FileInfo(fullPath)
            afarr(0) = (finfo.Length / (1024 * 1024)).ToString("F3")
            afarr(1) = finfo.LastWriteTime.ToString("dd/MM/yyyy hh:mm")
            Return afarr
        End If
    End Function
    ''' <summary>
    ''' Creates and shows a ProgressForm whose bar runs from 0 to cnt in steps of 1, so the caller
    ''' can step it once per processed item and close the form when finished.
    ''' </summary>
    Public Shared Function progressBar(cnt As Integer, Title As String, Optional resetAbort As Boolean = True) As ProgressForm
        Dim pbar As New ProgressForm With {
            .Text = Title,
            .HelpButton = True
        }

        pbar.Show()
        pbar.pBar.Minimum = 0
        pbar.pBar.Maximum = cnt
        pbar.pBar.Step = 1
        pbar.BringToFront()
        pbar.label.Text = ""
        Return pbar
    End Function
    ''' <summary>
    ''' Adds every element of str in order; with clear set, the combo box is emptied first.
    ''' </summary>
    Public Shared Function comboBoxStuffer(str() As String, ByRef comboBox As ComboBox, Optional clear As Boolean = False) As Boolean
        If clear = True Then comboBox.Items.Clear()
        Dim i As Integer
        For i = str.GetLowerBound(0) To str.GetUpperBound(0)
            comboBox.Items.Add(str(i))
        Next
    End Function

    ''' <summary>
    ''' Opens each direct subkey read-only and returns the open keys in the order GetSubKeyNames
    ''' lists them; a subkey that cannot be opened is added as Nothing.
    ''' </summary>
    Public Shared Function getRegistrySubKeys(key As RegistryKey) As IList(Of RegistryKey)
        Dim SubKeys As IList(Of RegistryKey) = New List(Of RegistryKey)
        Dim subKeyNames As String() = key.GetSubKeyNames()
        Dim i As Integer
        For i = 0 To subKeyNames.GetUpperBound(0)
            Dim subKey As RegistryKey = key.OpenSubKey(subKeyNames(i), False)
            SubKeys.Add(subKey)
        Next i
        Return SubKeys
    End Function

    ''' <summary>
    ''' For "C:\a\b.txt" this gives "b.txt", with ReturnPath it gives "C:\a\" including the trailing
    ''' backslash, and trimFileSuffix first cuts at the last dot, giving "b" or "C:\a\". A string
    ''' with no backslash is returned whole, and Nothing or "" gives "".
    ''' </summary>
    Public Shared Function getFileNameOrPath(ByVal str As String, Optional ByVal ReturnPath As Boolean = False, Optional ByVal trimFileSuffix As Boolean = False) As String
        If str Is Nothing Or str = "" Then Return ""
        Dim pos As Integer
        If trimFileSuffix = True Then
            pos = InStrRev(str, ".")
            str = Left(str, pos - 1)
        End If
        pos = InStrRev(str, "\")
        If pos = 0 Then Return str
        If ReturnPath = True Then
            Return Left(str, pos)
        Else
            Return Right(str, str.Length - pos)
        End If
    End Function
    ' write to registry, based on Revit API
    'v2013 LParam is a structure, so writing to double not possible
    ' strategy is to write out bytes to the byte array.
    '
    Public Shared Function RegWordtoBytes(ByRef regpar As Object, ByVal nV As String, ByVal offSet As Long, Optional ByVal zeroEnd As Boolean = False)
        ' Writes each character of nV into regpar as two bytes starting at offSet: the character
        ' code, then a zero byte. With nV "AB" and offSet 10, regpar(10)=65, regpar(11)=0,
        ' regpar(12)=66, regpar(13)=0. regpar must reach at least offSet + 2*Len(nV) - 1.
        Dim newVtot(nV.Length) As Char
        Dim newV() As Char = nV
        Dim ib As Integer = 1
        Dim ubnd As Long = (Len(nV) - 1) * 2 + offSet
        Dim i As Long
        For i = offSet To ubnd Step 2
            regpar(i) = AscW(Mid(nV, ib, 1))
            regpar(i + 1) = 0
            ' With zeroEnd, the two bytes after each pair are zeroed too; the next character
            ' overwrites them, so only the last character leaves a two-byte zero terminator behind
            ' it, which needs two more slots in regpar.
            If zeroEnd = True Then
                regpar(i + 2) = 0
                regpar(i + 3) = 0
            End If
            ib += 1
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Marshals value into an unmanaged buffer of Marshal.SizeOf bytes, copies it out byte by byte
    ''' and frees the buffer. Value must be a structure or class with a layout that Marshal can
    ''' size.
    ''' </summary>
    Public Shared Function StructureToBytes(value As [Object]) As Byte()
        Dim [size] As Integer = Marshal.SizeOf(value)
        Dim allocatedPtr As IntPtr = Marshal.AllocHGlobal([size])
        Marshal.StructureToPtr(value, allocatedPtr, False)
        Dim bytes(size - 1) As [Byte]
        Dim i As Integer
        For i = 0 To [size] - 1
            bytes(i) = Marshal.ReadByte(allocatedPtr, i)
        Next
        Marshal.FreeHGlobal(allocatedPtr)
        Return bytes
    End Function

    ''' <summary>
    ''' Chooses a step that divides the pts - 1 intervals as evenly as possible, starting from the
    ''' requested div, and returns it while also setting startIndex. With pts = 11 and div = 5, 10
    ''' splits evenly, so both are 5.
    ''' </summary>
    Public Shared Function bestIncrement(pts As Integer, div As Integer, ByRef startIndex As Integer) As Integer
        ' If div equals the number of intervals, it is halved before the search.
        If pts - 1 = div Then div = (pts - 1) / 2
        Dim r As Integer
        Dim t As Integer = Math.DivRem(pts - 1, div, r)
        If r = 0 Then
            startIndex = div
            Return div
        End If

        ' A div above half the intervals is cut to half. If the interval count is even, that half
        ' is returned at once: pts = 9 with div = 6 gives 4.
        If div > (pts - 1) / 2 Then
            If isEven(pts - 1) = True Then
                startIndex = (pts - 1) / 2
                Return startIndex
            Else
                div = (pts - 1) / 2
            End If
        End If

        Dim bestMatch As Integer = 999
        Dim bestStart As Integer = 0
        Dim bestDiv As Integer = 0

        ' Tries div+i and div-i for i up to the smaller of div/3 and pts/4, rounded to an integer,
        ' and returns the first exact divisor. Otherwise it keeps the candidate with the smallest
        ' gap between itself and its remainder. With pts = 14 and div = 4, only i = 1 runs: 13 mod
        ' 5 leaves 3, a gap of 2, and 13 mod 3 leaves 1, also a gap of 2, so 5 is kept because
        ' later ties do not replace it.
        For i As Integer = 1 To Math.Min(div / 3, pts / 4)
            Math.DivRem(pts - 1, div + i, r)
            If r = 0 Then
                startIndex = div + i
                Return div + i
            Else
                If bestMatch > Math.Abs(div + i - r) Then
                    bestDiv = div + i
                    bestStart = div + i
                    bestMatch = Math.Abs(div + i - r)
                End If
            End If
            Math.DivRem(pts - 1, div - i, r)
            If r = 0 Then
                startIndex = div - i
                Return div - i
            Else
                If bestMatch > Math.Abs(div - i - r) Then
                    bestDiv = div - i
                    bestStart = div - i
                    bestMatch = Math.Abs(div - i - r)
                End If
            End If
        Next

        If bestDiv <> 0 Then
            startIndex = bestDiv
            Return bestStart
        End If

        ' Reached only when the loop recorded nothing, for example when div/3 rounds to 0. Then
        ' div is returned with startIndex one below it.
        startIndex = div - 1
        Return div
    End Function

    ''' <summary>
    ''' A negative odd number leaves a remainder of -1 and also counts as odd.
    ''' </summary>
    Public Shared Function isEven(num As Integer) As Boolean
        Dim R As Integer = 0
        Math.DivRem(num, 2, R)
        If R = 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Shell returns the new process ID, and a nonzero ID converts to True.
    ''' </summary>
    Public Shared Function ArNotepad(fname As String) As Boolean
        Return Shell("notepad " & wrap(fname, False, False, ","), AppWinStyle.NormalFocus)
    End Function
    ''' <summary>
    ''' When newFile is set, only the delete prompt and deletion happen: Excel is not launched and 0
    ''' is returned. Otherwise Excel is launched with fname, and with waitForClose Shell blocks
    ''' until Excel exits, returning 0 in that case.
    ''' </summary>
    Public Shared Function ExcelOpen(ByVal fname As String, Optional ByVal newFile As Boolean = False, Optional ByVal waitForClose As Boolean = False) As Integer
        'returns taskhandle of the app
        If (fname.Contains(" ") And Not fname.StartsWith("""")) Then fname = wrap(fname, False, False, ",")
        Dim ts As Integer = 0
        If newFile Then
            If MsgBox("Delete " & fname, vbYesNo) = MsgBoxResult.Yes Then
                If System.IO.File.Exists(Utils.stripQuote(fname)) Then
                    Try
                        System.IO.File.Delete(Utils.stripQuote(fname))
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                End If
            End If
        Else
            ts = Shell(defProgPath("excel") & " " & fname, AppWinStyle.NormalFocus, waitForClose)
        End If
        Return ts
    End Function
    ''' <summary>
    ''' "Prompt" as fname asks the user for a file, and cancelling returns 0. With newFile, an
    ''' existing file prompts: Yes opens it, No deletes it and writes a new one through ExcelWrite
    ''' before opening, and Cancel returns 0. A missing file is created the same way. The open flag
    ''' controls every launch except the Yes answer.
    ''' </summary>
    Public Shared Function ExcelOpenCreate(ByVal fname As String, Optional ByVal newFile As Boolean = False, Optional ByVal open As Boolean = True) As Integer
        If fname = "Prompt" Then
            fname = Utils.browseForExcelFile("Export", Nothing, False, "Select file", False, False)
            If fname Is Nothing Then Return 0
        End If
        If (fname.Contains(" ") And Not fname.StartsWith("""")) Then fname = wrap(fname, False, False, ",")
        Dim ts As Integer
        If newFile Then
            If System.IO.File.Exists(Utils.stripQuote(fname)) Then
                Dim msg As Integer = MsgBox("File Exists. Yes to Open, No for new file, or Cancel, to quit?", MsgBoxStyle.YesNoCancel)
                If msg = vbYes Then
                    ts = Shell(defProgPath("excel") & " " & fname, AppWinStyle.NormalFocus)
                ElseIf msg = vbNo Then
                    Try
                        System.IO.File.Delete(Utils.stripQuote(fname))
                        ExcelWrite(fname, Nothing, Nothing, False, False, False, Nothing, True, False)
                        If open = True Then ts = Shell(defProgPath("excel") & " " & fname, AppWinStyle.NormalFocus)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                ElseIf msg = vbCancel Then
                    Return 0
                End If
            Else
                ExcelWrite(fname, Nothing, Nothing, False, False, False, Nothing, True, False)
                If open = True Then ts = Shell(defProgPath("excel") & " " & fname, AppWinStyle.NormalFocus)
            End If

        Else
            If open = True Then ts = Shell(defProgPath("excel") & " " & fname, AppWinStyle.NormalFocus)
        End If
        ' Every path that does not return 0 early returns -1; the launched process ID in ts is not
        ' returned.
        Return -1
    End Function
    ''' <summary>
    ''' Opens the workbook read-only in a new Excel instance and copies the used range of the active
    ''' sheet into a string array indexed from 1. Row 0 and column 0 stay "". An empty name returns
    ''' False rather than an array, and a missing file returns Nothing after a message.
    ''' </summary>
    Public Shared Function ExcelReadBaseOne(ByVal FileName As String, Optional ByVal cols As Long = 0, Optional ByVal rows As Long = 0, Optional ByVal stopOnEmpty As Boolean = False) As Object
        Dim oXL As Excel.Application
        Dim oWB As Microsoft.Office.Interop.Excel.Workbook
        Dim vals(,) As Object
        Dim row As Integer
        Dim col As Integer

        'If no filename is provided just return
        If FileName = "" Or FileName Is Nothing Then Return False

        If Not System.IO.File.Exists(FileName) Then
            MsgBox("File " & FileName & " does not exist")
            Return Nothing
        End If

        oXL = New Excel.Application
        ' An error while opening or reading quits and kills Excel before the exception is rethrown
        ' to the caller.
        Try
            oWB = oXL.Workbooks.Open(FileName, 0, True)
            vals = oWB.Worksheets.Application.ActiveSheet.UsedRange.value
        Catch
            oXL.Quit()
            ExcelKill(oXL)
            Throw
        End Try
        ' A nonzero rows or cols is raised by one, so the array bound becomes one above the value
        ' passed. With rows = 0 and a 10-by-5 used range, the result is strVals(10, 5).
        If rows = 0 Then
            rows = vals.GetUpperBound(0)
        Else
            rows += 1
        End If
        If cols = 0 Then
            cols = vals.GetUpperBound(1)
        Else
            cols += 1
        End If

        Dim strVals(rows, cols) As String

        Dim regi As Integer
        Dim regj As Integer
        For regi = strVals.GetLowerBound(0) To strVals.GetUpperBound(0)
            For regj = strVals.GetLowerBound(1) To strVals.GetUpperBound(1)
                strVals(regi, regj) = ""
            Next regj
        Next regi

        ' Cells beyond either array's bounds are skipped. Empty cells stay "". A conversion
        ' failure shows the row and column and returns what was filled so far.
        Try
            For row = 1 To Math.Min(vals.GetUpperBound(0), strVals.GetUpperBound(0))
                For col = 1 To Math.Min(vals.GetUpperBound(1), strVals.GetUpperBound(1))
                    If vals(row, col) IsNot Nothing Then
                        strVals(row, col) = vals(row, col).ToString
                    End If
                Next col
            Next row
        Catch ex As Exception
            MsgBox("Failed Excel read:  " & ex.Message & ":" & row.ToString & "," & col.ToString)
        End Try

        oWB.Close()

        oXL.Quit()
        ExcelKill(oXL)

        Return strVals

    End Function
End Class
