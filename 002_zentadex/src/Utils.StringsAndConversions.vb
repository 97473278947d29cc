' Shared, stateless helpers for text, number and colour conversion: removing lines from a text
' file, padding and quoting strings for comma-separated output, turning colour integers into
' "R:G:B" text and back through binary digit strings, unit and angle conversion, stepping numbers
' and letter sequences, sorting and counting delimited rows, and splitting delimited text into a
' two-dimensional array. The colour helpers depend on padStrNum and BinaryToBase10, the file and
' Explorer helpers reuse wrap and stripQuote, and sortAndCount rebuilds rows with arrayToString.
' Several helpers report failure with a MsgBox and return False or Nothing rather than throwing.
Imports Microsoft.Win32

Partial Public Class Utils

    ''' <summary>
    ''' Rewrites file_Name without every line that exactly equals one of the entries in str, and
    ''' returns True once written. For example, a file holding a, b, c with str = {"b"} ends up
    ''' holding a and c. When the file is missing, s2 stays Nothing, so the copy loop throws and the
    ''' Catch reports it and returns False.
    ''' </summary>
    Public Shared Function textFileRemoveLines(
                                         ByVal file_Name As String,
                                         ByVal str() As String,
                                         Optional ByVal unicode As Boolean = False
                                               ) As Boolean
        Dim i As Integer
        Dim strS() As String
        Dim sString As Integer
        Dim s2() As String
        If System.IO.File.Exists(file_Name) Then

            s2 = System.IO.File.ReadAllLines(file_Name)

            ' sString starts as the index of the last line and drops by one per removed line, so
            ' it ends as the index of the last kept line, which sizes strS.
            sString = s2.GetUpperBound(0)

            For lineNo As Integer = 0 To s2.GetUpperBound(0)
                Dim removed As Boolean = False
                For j As Integer = 0 To str.GetUpperBound(0)
                    If str(j) = s2(lineNo) Then
                        ' Removed lines are marked with the placeholder "Null" so that the second
                        ' pass can skip them without resizing the array.
                        s2(lineNo) = "Null"
                        removed = True
                        ' One match is enough, so a line listed twice in str is still counted as
                        ' only one removal.
                        Exit For
                    End If
                Next j
                If removed = True Then
                    sString = sString - 1
                End If
            Next lineNo
        End If

        ' Every line matched, so the count fell to -1; the file is emptied and the call counts as
        ' a success.
        If sString < 0 Then
            System.IO.File.WriteAllText(file_Name, "")
            textFileRemoveLines = True
            Exit Function
        End If
        Try
            ReDim strS(0 To sString)
            i = 0
            For j As Integer = 0 To s2.GetUpperBound(0)
                If s2(j) <> "Null" Then
                    strS(i) = s2(j)
                    i = i + 1
                End If
            Next j
            ' Encoding.Unicode writes UTF-16 text, while the plain WriteAllLines overload writes
            ' UTF-8.
            If unicode Then
                System.IO.File.WriteAllLines(file_Name, strS, System.Text.Encoding.Unicode)
            Else
                System.IO.File.WriteAllLines(file_Name, strS)
            End If

            Return True

        Catch ex As System.Exception
            MsgBox("Failed writing string() to file " & file_Name & vbNewLine & ex.Message & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the larger of the two values, or the smaller one when min is True; on a tie both
    ''' branches give the same number.
    ''' </summary>
    Public Shared Function maxVal(ByVal v1 As Integer, ByVal v2 As Integer, Optional ByVal min As Boolean = False) As Integer
        If min Then
            If v1 < v2 Then
                maxVal = v1
            Else
                maxVal = v2
            End If
        Else
            If v1 > v2 Then
                maxVal = v1
            Else
                maxVal = v2
            End If
        End If
    End Function


    Public Shared Function addReturn(ByVal val As Boolean) As String
        If val Then
            addReturn = vbNewLine
        Else
            addReturn = ""
        End If
    End Function

    Public Shared Function addTab(ByVal val As Boolean) As String
        If val Then
            addTab = vbTab
        Else
            addTab = ""
        End If
    End Function


    ''' <summary>
    ''' Builds the result one space at a time, so a cnt of zero or below returns an empty string.
    ''' </summary>
    Public Shared Function spaceFill(ByVal cnt As Integer) As String
        Dim l As Integer
        spaceFill = ""
        For l = 1 To cnt
            spaceFill = spaceFill + " "
        Next l
    End Function

    Public Shared Function Int2RGB(ByVal ICol As Integer, Optional ByVal splitChar As String = ":") As String
        ' Example: 255 pads to 24 binary digits, so the two high groups are 0 and the low group
        ' is 255, giving "255:0:0".
        Dim RGB As String = padStrNum(Convert.ToString(ICol, 2), 24)

        ' The rightmost eight binary digits, the lowest byte, are read as red, the middle eight as
        ' green and the leftmost eight as blue. For example, 65280 pads to
        ' 000000001111111100000000 and gives "0:255:0".
        Dim R As String = Right(RGB, 8)
        Dim G As String
        Dim B As String
        B = Left(RGB, 8)
        G = Left(Mid(RGB, 9), 8)


        Int2RGB = BinaryToBase10(R).ToString & splitChar & BinaryToBase10(G).ToString & splitChar & BinaryToBase10(B).ToString
    End Function

    ''' <summary>
    ''' Expects at least three parts in "R:G:B" order and rebuilds the integer with blue in the high
    ''' byte and red in the low byte, the reverse of Int2RGB. For example, "255:0:0" becomes
    ''' 000000000000000011111111, which is 255.
    ''' </summary>
    Public Shared Function RGB2Int(ByVal ICol As String, Optional ByVal splitChar As String = ":") As Integer
        Dim s2 As Array = Split(ICol, splitChar)
        Dim B As String = padStrNum(Convert.ToString(CInt(s2(2)), 2), 8)
        Dim G As String = padStrNum(Convert.ToString(CInt(s2(1)), 2), 8)
        Dim R As String = padStrNum(Convert.ToString(CInt(s2(0)), 2), 8)
        RGB2Int = CInt(BinaryToBase10(B & G & R))
    End Function


    ''' <summary>
    ''' Reads the digits from right to left and weights each by 2 raised to its distance from the
    ''' end. For example, "101" gives 1 + 0 + 4 = 5. An empty string gives 0, and a character that
    ''' is not a digit makes CShort throw.
    ''' </summary>
    Public Shared Function BinaryToBase10(ByVal binary As String) As Decimal
        Dim base10 As Decimal
        Dim cdigit As Short
        Dim ePower As Short
        Dim digit As Integer
        digit = binary.Length
        For i As Integer = digit - 1 To 0 Step -1
            cdigit = CShort(binary.Substring(i, 1))
            ePower = CShort(digit - i - 1)
            base10 += CDec(cdigit * Math.Pow(2, ePower))
        Next
        Return base10
    End Function

    Public Shared Function padStrNum(ByVal s1 As String, ByVal l As Integer) As String
        'Adds 0 to left of number string so that whole string has length l
        'Useful for double entry digits, so 1 can be represented as '01'


        Dim neg As Boolean = False
        If s1.Contains("-") Then
            neg = True
            s1 = s1.TrimStart("-"c)
        End If

        ' The digits from the point onward are added to the target length, so only the part before
        ' the point is padded. For example, "1.5" with l = 3 becomes "001.5".
        If s1.Contains(".") Then
            l = l + s1.Length - s1.IndexOf(".")
        End If

        ' The minus sign counts toward the width. For example, "-5" with l = 3 pads "5" to "05"
        ' and returns "-05".
        If neg Then l = l - 1

        ' A string that is already as long as the target runs no iterations and is returned
        ' unchanged.
        For i As Integer = 1 To l - Len(s1)
            s1 = "0" & s1
        Next i

        If neg Then s1 = "-" & s1

        Return s1

    End Function

    ''' <summary>
    ''' PadLeft never shortens the text, and unlike padStrNum it has no handling for a minus sign or
    ''' a decimal point.
    ''' </summary>
    Public Shared Function padNum(ByVal i As Long, ByVal sPlaces As Integer) As String
        Return i.ToString.PadLeft(sPlaces, "0"c)
    End Function

    Public Shared Function padNum(ByVal i As String, ByVal sPlaces As Integer) As String
        Return i.PadLeft(sPlaces, "0"c)
    End Function

    Public Shared Function trimR(ByVal s1 As String, ByVal lCharsAtStart As Integer) As String
        ' Drops the first lCharsAtStart characters; a count larger than the string length makes
        ' Substring throw.
        Return s1.Substring(lCharsAtStart)
    End Function

    Public Shared Function triml(ByVal s1 As String, ByVal rCharsAtEnd As Integer) As String
        Dim l As Integer
        l = Len(s1)
        ' Keeps all but the last rCharsAtEnd characters; a count larger than the length gives Left
        ' a negative length, which it rejects.
        triml = Left(s1, l - rCharsAtEnd)
    End Function

    Public Shared Function rad2deg(ByVal Value As Double) As Double
        Return Value * 180.0 / Math.PI
    End Function

    Public Shared Function deg2rad(ByVal Value As Double) As Double
        Return Value * Math.PI / 180.0
    End Function

    Public Shared Function mm2f(ByVal Value As Double) As Double
        ' 304.8 is the number of millimetres in one foot.
        mm2f = Value / 304.8
    End Function

    Public Shared Function f2mm(ByVal Value As Double) As Double
        f2mm = Value * 304.8
    End Function

    Public Shared Function f2m2(ByVal Value As Double) As Double
        ' 0.09290304 is 0.3048 squared, the square metres in one square foot. A value of 1 gives
        ' about 0.0929.
        f2m2 = Value * 0.09290304
    End Function

    ''' <summary>
    ''' For "excel", returns the default value stored under the Excel.CSV open command key, or "Not
    ''' Here" when that value is absent. For "acad", returns a fixed launcher path without checking
    ''' that it exists. Any other name leaves the result as Nothing.
    ''' </summary>
    Public Shared Function defProgPath(ByVal Program As String) As String
        If Program = "excel" Then
            defProgPath = Registry.GetValue("HKEY_CLASSES_ROOT\Excel.CSV\shell\Open\command", "", "Not Here")
        ElseIf Program = "word" Then
        ElseIf Program = "acad" Then
            defProgPath = "C:\Program Files\Common Files\Autodesk Shared\AcShellEx\AcLauncher.exe"
        End If
    End Function

    ''' <summary>
    ''' Cleans each cell of the array in place, but only cells that contain a double quote
    ''' somewhere; every cell must be non-Nothing for Contains to run.
    ''' </summary>
    Public Shared Function stripquotes(ByRef arr(,) As String)
        For i As Integer = arr.GetLowerBound(0) To arr.GetUpperBound(0)
            For j As Integer = arr.GetLowerBound(1) To arr.GetUpperBound(1)
                If arr(i, j).Contains("""") Then
                    arr(i, j) = stripQuote(arr(i, j))
                End If
            Next j
        Next i
    End Function

    ''' <summary>
    ''' Quotes are removed only when they enclose the whole string, and TrimStart and TrimEnd remove
    ''' every repeated quote at each end. Double quotes are handled first, so "'abc'" inside double
    ''' quotes becomes 'abc' and then abc.
    ''' </summary>
    Public Shared Function stripQuote(ByVal s1 As String) As String
        If Left(s1, 1) = """" And Right(s1, 1) = """" Then
            s1 = s1.TrimStart(""""c).TrimEnd(""""c)
        End If

        If Left(s1, 1) = "'" And Right(s1, 1) = "'" Then
            s1 = s1.TrimStart("'"c).TrimEnd("'"c)
        End If

        Return s1
    End Function

    ''' <summary>
    ''' Quotes a value for comma-separated text. Nothing becomes an empty quoted pair, and text with
    ''' no quotes is simply enclosed.
    ''' </summary>
    Public Shared Function wrap(ByVal s1 As String,
                                Optional ByVal addcomma As Boolean = False,
                                Optional ByVal WrapAtCommas As Boolean = False,
                                Optional ByVal trailChar As String = ",") As String


        If s1 Is Nothing Then s1 = ""

        If InStr(s1, """") = 0 Then
            s1 = """" & s1 & """"
        Else
            ' Text that is already enclosed in quotes is unwrapped first, so a value such as "abc"
            ' in quotes comes back the same instead of gaining a second layer.
            If s1.IndexOf(""""c) = 0 And s1.LastIndexOf(Chr(34)) = s1.Length - 1 Then
                s1 = s1.TrimStart(""""c).TrimEnd(""""c)
            End If
            'double quotes already in... so need to double them up!
            s1 = s1.Replace("""", """""")

            s1 = """" & s1 & """"
        End If
        ' Turns every comma into a quote, a comma and a quote, so that a,b becomes "a","b" as
        ' separate quoted fields; this applies to any comma in the text.
        If WrapAtCommas Then s1 = s1.Replace(",", Chr(34) & "," & Chr(34))

        If addcomma Then s1 = s1 & trailChar

        Return s1

    End Function

    ''' <summary>
    ''' Works like wrap but does not double inner quotes, and appends splitChar, "{" by default,
    ''' when addSplit is set.
    ''' </summary>
    Public Shared Function wrapA(ByVal s1 As String,
                                          Optional ByVal addSplit As Boolean = False,
                                          Optional ByVal splitChar As String = "{"
                                         ) As String


        If InStr(s1, """") = 0 Then
            s1 = """" & s1 & """"
        Else
            If (s1.IndexOf(""""c) = 0) And (s1.LastIndexOf(""""c) = s1.Length - 1) Then
                s1 = s1.Trim(""""c)
            End If
            s1 = """" & s1 & """"
        End If

        If addSplit Then s1 = s1 & splitChar

        wrapA = s1
    End Function

    ''' <summary>
    ''' True only for the ASCII digits 0 to 9.
    ''' </summary>
    Public Shared Function IsNumber(ByVal str As Char) As Boolean
        If Asc(str) >= 48 And Asc(str) <= 57 Then
            IsNumber = True
        Else
            IsNumber = False
        End If
    End Function

    ''' <summary>
    ''' Returns the next value in a sequence. Numeric text is parsed and incremented, so "007"
    ''' becomes "8". Otherwise only the last character decides the path. An empty string is not
    ''' accepted, because Substring(-1) throws.
    ''' </summary>
    Public Shared Function incNoOrAlpha(ByVal s As String, Optional ByVal charUpdateType As Integer = 0) As String
        If IsNumeric(s) Then
            incNoOrAlpha = CStr(CDbl(s) + 1)
        Else
            Dim l As Integer
            l = s.Length
            Dim sNew As String = ""
            If l > 1 Then sNew = s.Substring(0, l - 1)
            Dim sOld As String = s
            s = s.Substring(l - 1)
            Dim n As Integer = AscW(s)
            ' The last character is A to Y or a to y. With charUpdateType 2 and more than one
            ' character, every character is advanced by one and Z or z wraps to A or a, so "AB"
            ' becomes "BC". Otherwise only the last character advances, so "AB" becomes "AC".
            If (n >= 65 And n < 90) Or (n >= 97 And n < 122) Then
                If l > 1 And charUpdateType = 2 Then
                    Dim rtn As String = ""
                    For i As Integer = 0 To l - 1
                        rtn = rtn & Chr(AscW(sOld(i)) + If(sOld(i) = "Z"c Or sOld(i) = "z"c, -25, 1))
                    Next
                    Return rtn
                Else
                    incNoOrAlpha = sNew & Chr(n + 1)
                End If

                Exit Function

            ElseIf n = 90 Or n = 122 Then
                Dim c As Integer
                c = n - 25
                Select Case charUpdateType
                    ' Spreadsheet-column style: the prefix is incremented recursively and A is
                    ' appended. "AZ" becomes "BA", "ZZ" becomes "AAA" and a lone "Z" becomes "AA".
                    Case 0
                        If l > 1 Then
                            incNoOrAlpha = incNoOrAlpha(sNew, charUpdateType) & Chr(c)
                            Exit Function
                        Else
                            incNoOrAlpha = Chr(c) & Chr(c)
                            Exit Function

                        End If
                    ' Like case 0, but a lowercase "a" is always appended and the prefix is
                    ' stepped with the default type, so "AZ" becomes "Ba" and a lone "Z" becomes
                    ' "Aa".
                    Case 1
                        If l > 1 Then
                            incNoOrAlpha = incNoOrAlpha(sNew) & "a"
                            Exit Function
                        Else
                            incNoOrAlpha = Chr(c) & "a"
                            Exit Function
                        End If
                    ' Every character is advanced with wrapping and then c is appended, so "AZ"
                    ' becomes "BAA".
                    Case 2
                        'add a character
                        If l > 1 Then
                            Dim rtn As String = ""
                            For i As Integer = 0 To l - 1
                                rtn = rtn & Chr(AscW(sOld(i)) + If(sOld(i) = "Z"c Or sOld(i) = "z"c, -25, 1))
                            Next
                            rtn = rtn & Chr(c)
                            Return rtn
                        Else
                            incNoOrAlpha = Chr(c) & Chr(c)
                            Exit Function
                        End If
                End Select
            End If

            ' A last character that is not a letter, or a charUpdateType other than 0, 1 or 2
            ' after a Z, returns the input unchanged.
            incNoOrAlpha = sOld
        End If
    End Function

    ''' <summary>
    ''' True only for the ASCII letters A to Z and a to z.
    ''' </summary>
    Public Shared Function IsLetter(ByVal str As Char) As Boolean
        Dim code As Integer
        code = Asc(str)
        If (code >= 65 And code <= 90) Then
            IsLetter = True
        ElseIf (code >= 97 And code <= 122) Then
            IsLetter = True
        Else
            IsLetter = False
        End If
    End Function

    ''' <summary>
    ''' Lowercases each "MM" that has no ASCII letter on either side. For example, "10MM" becomes
    ''' "10mm", while "SUMMER" and "MMX" are left alone.
    ''' </summary>
    Public Shared Function repStringMM(ByVal oString As String) As String
        If InStr(oString, "MM") = 0 Then
            repStringMM = oString
            Exit Function
        End If

        ' Before the start of the text the neighbour counts as a space, so a leading MM is changed
        ' too. The replacement keeps the same length, so the loop bounds stay valid after each
        ' change.
        For i As Integer = 0 To oString.Length - 2
            If oString.Substring(i, 2) = "MM" Then
                Dim begC As String = If(i > 0, oString.Substring(i - 1, 1), " ")
                Dim endC As String
                If i + 2 < oString.Length Then
                    endC = oString.Substring(i + 2, 1)
                Else
                    endC = " "
                End If

                ' begC and endC are one-character strings that are converted to Char for IsLetter,
                ' so digits, spaces and punctuation all count as non-letters.
                If (IsLetter(begC) Or IsLetter(endC)) = False Then
                    Dim l As Integer = oString.Length
                    Dim st1 As String = Left(oString, i)
                    Dim st2 As String = oString.Substring(i + 2)
                    oString = st1 & "mm" & st2
                End If
            End If
        Next i

        repStringMM = oString

    End Function

    ''' <summary>
    ''' Case-insensitive replace. Each pass finds the first remaining match and splices in
    ''' replaceString. For example, ("aXbxc", "x", "-") gives "a-bxc" and then "a-b-c".
    ''' </summary>
    Public Shared Function repString(ByVal oString As String, ByVal findString As String, ByVal replaceString As String) As String

        Dim i As Integer = 0

        Do
            i = InStr(UCase(oString), UCase(findString))
            If i = 0 Then
                repString = oString
                Exit Function
            End If
            Dim l1 As Integer = findString.Length
            Dim l2 As Integer = oString.Length

            Dim str1 As String
            If i > 1 Then
                str1 = Left(oString, i - 1)
            Else
                str1 = ""
            End If

            Dim str2 As String
            ' Keeps the text after the match. For "aXbxc" the match is at position 2 with length 1
            ' in a string of 5, so Right takes 3 characters, "bxc".
            str2 = Right(oString, l2 - l1 - i + 1)
            oString = str1 & replaceString & str2

        Loop While InStr(LCase(replaceString), LCase(findString)) = 0
        Return oString

    End Function


    ''' <summary>
    ''' Returns the text after the last dot without the dot, so "a.b.txt" gives "txt"; a name with
    ''' no dot is returned whole.
    ''' </summary>
    Public Shared Function getFileSuffix(ByVal str As String) As String
        Dim i As Integer
        i = InStrRev(str, ".")
        If i = 0 Then
            getFileSuffix = str
            Exit Function
        End If

        getFileSuffix = Right(str, str.Length - i)

    End Function

    ''' <summary>
    ''' Returns the matching files, by default searching every subdirectory. A missing folder or an
    ''' empty result returns Nothing, with a message unless quiet is set. Exceptions raised by
    ''' GetFiles are not caught here.
    ''' </summary>
    Public Shared Function findfiles(ByVal DirName As String,
                                     ByVal SearchFor As String,
                                     Optional ByVal mySearchOp As System.IO.SearchOption = System.IO.SearchOption.AllDirectories,
                                     Optional ByVal quiet As Boolean = False) As System.IO.FileInfo()

        Dim myDir As IO.DirectoryInfo
        Dim fil As IO.FileInfo() ' array of files
        Dim MyArrayList As New List(Of String)
        Dim startDir As String = System.Environment.GetFolderPath( _
                                 System.Environment.SpecialFolder.Personal)

        If System.IO.Directory.Exists(DirName) = False Then
            If Not (quiet) Then MsgBox("The folder " & DirName & " does not exist." & vbLf)
            Return Nothing
        End If

        myDir = New IO.DirectoryInfo(DirName)
        fil = myDir.GetFiles(SearchFor, mySearchOp)

        If fil.Length = 0 Then
            If Not (quiet) Then MsgBox("No files match criteria " & wrap(DirName, True) & wrap(SearchFor))
            Return Nothing
        End If

        Return fil

    End Function

    Public Shared Function ArExplorer(ByVal filepath As String) As Boolean

        ' Shell returns the started process id, and a non-zero id is taken as success.
        Return Shell("explorer " & filepath, AppWinStyle.NormalFocus) <> 0
    End Function

    ''' <summary>
    ''' Sleeps for waitForMilliSeconds first, where zero means no wait, and then tries the path as
    ''' given, in wrapped form and with quotes stripped, selecting the first one that exists in
    ''' Explorer. If none exists, it opens the location from getFileNameOrPath, shows a message and
    ''' returns False; only the three select branches can return True.
    ''' </summary>
    Public Shared Function ArExplorerSelFile(ByVal filepath As String, Optional ByVal waitForMilliSeconds As Integer = 0) As Boolean
        System.Threading.Thread.Sleep(waitForMilliSeconds)
        If System.IO.File.Exists(filepath) Then

            Return Shell("explorer /select,""" & filepath & """", AppWinStyle.NormalFocus) <> 0

        ElseIf System.IO.File.Exists(wrap(filepath)) Then
            Return Shell("explorer /select," & wrap(filepath), AppWinStyle.NormalFocus) <> 0
        ElseIf System.IO.File.Exists(stripQuote(filepath)) Then
            Return Shell("explorer /select," & stripQuote(filepath), AppWinStyle.NormalFocus) <> 0
        Else
            Call ArExplorer(getFileNameOrPath(filepath, True, False))
            MsgBox("Unable to find file: " & filepath)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Writes each entry as prefix, key, fieldSplit, value and rowSplit, in the SortedList's key
    ''' order; the last row keeps its trailing rowSplit.
    ''' </summary>
    Public Shared Function sortedListToString(ByVal sl As SortedList,
                                                   Optional ByVal fieldSplit As String = ",",
                                                   Optional ByVal rowSplit As String = vbNewLine,
                                                   Optional ByVal prefix As String = "") As String

        sortedListToString = ""

        For i As Integer = 0 To sl.Count - 1
            sortedListToString += prefix & sl.GetKey(i) & fieldSplit & sl.GetByIndex(i) & rowSplit
        Next
    End Function

    ''' <summary>
    ''' Groups rows by their first ignoreValsFrom fields and appends a count of matching rows. The
    ''' fields from ignoreValsFrom onward are parsed as numbers and, when total is set, summed
    ''' across the group. The result rows come back in SortedList key order, each ending with
    ''' rowSplitChar.
    ''' </summary>
    Public Shared Function sortAndCount(ByVal ulist As String,
                                            ByVal ignoreValsFrom As Integer,
                                            Optional ByVal total As Boolean = False,
                                            Optional ByVal fieldsplitchar As String = ",",
                                            Optional ByVal rowSplitChar As String = vbNewLine)
        sortAndCount = ""
        Dim nhere As Integer
        Dim n As Integer
        Dim s As Integer
        Dim s1() As String = ulist.Split(rowSplitChar)
        Dim s2() As String
        Dim s3() As String
        Dim j As Integer
        Dim newS As String
        Dim ss As Integer
        Dim rep As New SortedList
        Dim sum() As Double
        Dim saveSum As Boolean
        ' The last piece after the final separator is never read, so a final row with no separator
        ' after it is skipped.
        For i As Integer = 0 To s1.GetUpperBound(0) - 1
            If Not String.IsNullOrWhiteSpace(s1(i)) Then
                'create the key with just the first n values in it
                s2 = s1(i).Split(fieldsplitchar)
                ' One numeric slot per value field; text that does not parse leaves its slot at
                ' zero. The row being counted needs at least ignoreValsFrom fields for the key
                ' comparison below.
                ReDim sum(0 To s2.GetUpperBound(0) - ignoreValsFrom)
                nhere = 1
                j = 0
                For n = ignoreValsFrom To s2.GetUpperBound(0)
                    Try
                        sum(j) = CDbl(s2(n))
                    Catch ex As System.Exception

                    End Try
                    j = j + 1
                Next n
                'now check against all lower items and count
                For s = i + 1 To s1.GetUpperBound(0) - 1
                    ' A row after i with fewer than ignoreValsFrom fields, a blank one included,
                    ' does not match.
                    s3 = s1(s).Split(fieldsplitchar)
                    saveSum = True
                    For ss = 0 To ignoreValsFrom - 1
                        If ss > s3.GetUpperBound(0) OrElse s2(ss) <> s3(ss) Then saveSum = False
                    Next
                    If saveSum Then
                        'pysical match completed
                        nhere = nhere + 1

                        'add values in from index position m
                        If total Then
                            j = 0
                            For n = ignoreValsFrom To s2.GetUpperBound(0)
                                Try
                                    sum(j) += CDbl(s3(n))
                                Catch ex As System.Exception
                                End Try
                                j = j + 1
                            Next n
                        End If
                    End If
                Next

                'since base sorted out put it back in there
                j = 0
                For n = ignoreValsFrom To s2.GetUpperBound(0)
                    ' A zero sum keeps the original field text, so values that did not parse, and
                    ' zeros as typed, survive unchanged; nonzero sums are rewritten in Double's
                    ' ToString form.
                    If sum(j) <> 0D Then
                        s2(n) = sum(j).ToString
                    Else
                        s2(n) = s2(n)
                    End If
                    j = j + 1
                Next n
                newS = arrayToString(s2, fieldsplitchar)
                ' arrayToString trims each field while rejoining them, and the first row to
                ' produce a given text keeps its count.
                If Not rep.ContainsKey(newS) Then rep.Add(newS, nhere)
            End If
        Next i
        sortAndCount = ""
        For i As Integer = 0 To rep.Count - 1
            If rep.GetKey(i) <> "" Then sortAndCount = sortAndCount + rep.GetKey(i) & fieldsplitchar & rep.GetByIndex(i) & rowSplitChar

        Next i

    End Function

    Public Shared Function sortList(ByVal ulist As String,
                                   Optional ByVal splitChar As String = vbNewLine,
                                   Optional ByVal keyed As Boolean = False,
                                   Optional ByVal keySplitChar As String = ":") As String

        ''<summary>Easy sorting function returns list</summary>
        Dim s1() As String = ulist.Split(splitChar)
        Dim s2 As SortedList

        Dim i As Integer

        For i = 0 To s1.GetUpperBound(0)
            s1(i) = s1(i).Trim
        Next i

        s2 = New System.Collections.SortedList
        For i = 0 To UBound(s1) - 1
            Try
                s2.Add(s1(i), i)
            Catch ex As System.Exception
            End Try
        Next i

        sortList = ""
        For i = 0 To s2.Count - 1
            If s2.GetKey(i) <> "" Then
                If keyed = False Then
                    sortList = sortList + s2.GetKey(i) & splitChar
                Else
                    Dim str As String = CStr(s2.GetKey(i))
                    ' c is the position of keySplitChar in the key, or -1 when the key lacks it.
                    Dim c As Integer = str.IndexOf(keySplitChar)
                    sortList = sortList + trimRold(str, c + 2) & splitChar
                End If
            End If
        Next i

        Return sortList.TrimEnd(splitChar)
    End Function

    Public Shared Function sortList2(ByVal ulist As String,
                                     Optional ByVal noDuplicates As Boolean = False,
                                     Optional ByVal noNull As Boolean = False
                                     ) As SortedList

        ' Splits on carriage return only and skips the last piece. Each item is stored as both key
        ' and value, and an item that is already present, whether or not noDuplicates is set, is
        ' dropped by the Contains check or by the Catch around Add.
        Dim s1() As String = ulist.Split(Chr(13))
        Dim s2 As New SortedList
        For i As Integer = 0 To UBound(s1) - 1
            Try
                If String.IsNullOrEmpty(s1(i)) Then Continue For
                ' Removes a leading line feed, which remains when text that uses CR LF line ends
                ' is split on the carriage return alone.
                If Not (Asc(s1(i).Substring(0, 1)) <> 10) Then
                    s1(i) = Right(s1(i), Len(s1(i)) - 1)
                End If
                Dim nItem As String = stripQuote(s1(i))
                If noDuplicates Then
                    If s2.Contains(nItem) Then Continue For
                End If
                ' Without noNull, an item that is empty after stripping quotes is stored once as
                ' an empty key.
                If noNull And String.IsNullOrEmpty(nItem) Then Continue For
                s2.Add(nItem, nItem)
            Catch ex As System.Exception
            End Try
        Next i
        Return s2
    End Function

    ''' <summary>
    ''' Joins the trimmed, non-Nothing elements with splitChar. Only trailing copies of splitChar's
    ''' first character are removed, so with "," the result {"a", ""} becomes "a" rather than "a,".
    ''' </summary>
    Public Shared Function arrayToString(ByVal str() As String, Optional ByVal splitChar As String = vbNewLine) As String

        If str Is Nothing Then
            Return Nothing
        End If
        Dim rtnVal As String = ""
        For i As Integer = str.GetLowerBound(0) To str.GetUpperBound(0)
            If str(i) IsNot Nothing Then rtnVal += str(i).Trim & splitChar
        Next
        Return rtnVal.TrimEnd(CChar(splitChar))
    End Function


    Public Shared Function oneByOneChars(ByVal str As String)
        For i As Integer = 0 To str.Length - 1
            Dim s As String = str(i)
        Next
    End Function


    ''' <summary>
    ''' Splits lines and then fields into a grid whose size comes from the row count and the widest
    ''' row. For example, "a,b|c|" with "|" as the line separator gives row 0 = a, b and row 1 = c
    ''' and an empty cell, because the blank final piece is not counted.
    ''' </summary>
    Public Shared Function stringToArray(ByVal str As String,
                                         Optional ByVal dropFirstVal As Boolean = False,
                                         Optional ByVal splitLineChar As String = vbNewLine,
                                         Optional ByVal fieldSplitChar As String = ",",
                                         Optional ByVal nRows As Integer = -1,
                                         Optional ByVal nCols As Integer = -1,
                                         Optional ByVal ignoreNull As Boolean = False) As String(,)

        If str Is Nothing Then
            Return Nothing
        End If
        If ignoreNull Then

            ' Repeated line separators collapse into one so that empty lines disappear; lines that
            ' contain only spaces are kept.
            Dim n2 As String = splitLineChar & splitLineChar
            While str.Contains(n2)
                str = str.Replace(n2, splitLineChar)
            End While
        End If
        Dim tmp() As String = str.Split(splitLineChar)
        Dim carr1 As Long
        Dim carr2 As Long

        carr1 = tmp.GetUpperBound(0)
        If tmp(tmp.GetUpperBound(0)).Trim.Length = 0 Then carr1 = carr1 - 1

        For i As Integer = 0 To carr1
            Dim q As String()
            q = tmp(i).Trim.Split(fieldSplitChar)
            ' carr2 starts at 0 and keeps the largest field index seen, which becomes the column
            ' upper bound.
            If q.GetUpperBound(0) > carr2 Then carr2 = q.GetUpperBound(0)
        Next
        If dropFirstVal Then carr2 = carr2 - 1

        Dim carr As Long = carr1
        ' nRows and nCols are used as upper bounds and can only enlarge the grid. Rows beyond the
        ' data throw when tmp(i) is read, and the outer Catch leaves those rows as initArray set
        ' them.
        If nRows <> -1 And nRows > carr Then carr = nRows
        If nCols <> -1 And nCols > carr2 Then carr2 = nCols
        Dim arr2(carr, carr2) As String
        initArray(arr2, "", False)

        Dim arrN() As String
        For i As Integer = 0 To carr

            Try


                arrN = tmp(i).Trim.Split(fieldSplitChar)

                If dropFirstVal Then
                    For j As Integer = 0 To arrN.GetUpperBound(0)
                        Try
                            ' Shifts each row one field to the left; reading past the last field
                            ' throws and the Catch ignores it.
                            arr2(i, j) = arrN(j + 1).Trim
                        Catch ex As System.Exception
                        End Try
                    Next
                Else
                    For j As Integer = 0 To arrN.GetUpperBound(0)
                        Try
                            arr2(i, j) = arrN(j).Trim
                        Catch ex As System.Exception
                        End Try
                    Next
                End If
            Catch ex As System.Exception
            End Try
        Next
        Return arr2

    End Function

End Class
