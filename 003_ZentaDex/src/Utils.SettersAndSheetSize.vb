' Helpers for a Revit add-in that write family parameter values through a unit probe, find
' materials and views by case-insensitive name, and switch the application's shared parameter file
' between a remembered user path and a fixed path held on Command. They also turn paper size names
' into feet, reveal categories in a view, and sort or count delimited text with a SortedList that
' is rebuilt into a string. The shared parameter switch relies on the user path being captured
' before the fixed file is applied, so that it can be restored afterwards.
Imports System.IO
Imports Autodesk.Revit.DB

Partial Public Class Utils
    ''' <summary>
    ''' Finds a scale factor between the given text and the stored value by writing a known number,
    ''' conv, to a parameter of the same data type, reading back its display string, and taking the
    ''' ratio. For example, with val "500", conv 10000 and a read-back of "1000", the result is 500
    ''' / 1000 * 10000 = 5000, and that value is written to Par.
    ''' </summary>
    Public Shared Function setFamPartoDoubleVal(ByVal familyMan As Autodesk.Revit.DB.FamilyManager, ByVal Par As Autodesk.Revit.DB.FamilyParameter, ByVal val As String) As Double
        ' Lengths probe with 10000, slopes with 1, and every other data type with 1e9.
        Dim conv As Double = 1000000000.0
        Dim pt As ForgeTypeId = Par.Definition.GetDataType
        If pt = SpecTypeId.Length Then
            conv = 10000
        ElseIf pt = SpecTypeId.Slope Then
            conv = 1
        End If
        Dim curtype As FamilyType = familyMan.CurrentType
        Dim tmpPar As FamilyParameter
        Dim valin As String = ""
        Dim addedpar As Boolean = True
        Try    'Need to create a temp parameter to convert result
            ' If the temporary parameter cannot be added, the probe is written to Par itself.
            ' Par's value is then replaced again further down, and only a parameter that was
            ' actually added is removed.
            tmpPar = familyMan.AddParameter("tmp", GroupTypeId.IdentityData, pt, False)
        Catch ex As Exception
            tmpPar = Par
            addedpar = False
        End Try
        Try
            familyMan.SetValueString(tmpPar, conv)
        Catch ex As Exception
            ' When the probe value is rejected, it is retried at one thousandth, for example 1e9
            ' becomes 1e6 and 10000 becomes 10.
            conv = conv / 1000
            familyMan.SetValueString(tmpPar, conv)
        End Try
        valin = curtype.AsValueString(tmpPar)
        If addedpar Then familyMan.RemoveParameter(tmpPar)
        Try
            Dim vin As String = trimStringtoNumber(valin)
            ' When no number can be read from the probe, the raw text is written unscaled and
            ' returned as a Double.
            If String.IsNullOrWhiteSpace(vin) Then
                familyMan.SetValueString(Par, val)
                Return val
            End If
            Dim valout As Double = CDbl(vin)
            Dim retval As Double = CDbl(val) / valout * conv
            familyMan.SetValueString(Par, retval)
            Return retval
        Catch ex As Exception
            ' This fallback writes the raw text. The function then ends without a Return, so this
            ' path yields 0, just as the logged path does.
            Try    'if error in setting double value with conversion then try just value
                familyMan.SetValueString(Par, val)
            Catch ex2 As Exception
                writelog(ex.Message & ex.StackTrace, "", False, False, False, False, False, False)
                Return 0
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Returns the first material whose name matches ignoring case, or Nothing when none matches.
    ''' </summary>
    Public Shared Function setMatIDbyName(ByVal mName As String) As Autodesk.Revit.DB.ElementId
        For Each mat As Material In getAllMats(Nothing)
            If LCase(mat.Name) = LCase(mName) Then
                Return mat.Id
            End If
        Next
    End Function
    ''' <summary>
    ''' A path that does not exist is not applied, and the function then returns its default of
    ''' False. A failed assignment shows a message and also returns False.
    ''' </summary>
    Public Shared Function setSharedParameterFile(ByVal sharedfile As String) As Boolean
        Try
            If File.Exists(sharedfile) Then
                MYactiveApp.app.SharedParametersFilename = sharedfile
                Return True
            End If
        Catch ex As Exception
            MsgBox("Failed to set parameter file to: " & sharedfile)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' The flags are checked in a fixed order: read, then capture, then restore the user file, else
    ''' apply the fixed file. Only the first flag that is set takes effect, and the untyped return
    ''' is either the stored path or a Boolean.
    ''' </summary>
    Public Shared Function setSharedParameterFileToZentaDex(Optional ByVal setToUserSharedParFile As Boolean = False, Optional ByVal setZentaDexUserSharedParameterVariable As Boolean = False, Optional ByVal getZentaDexUserSharedParameterFileVariable As Boolean = False)

        If getZentaDexUserSharedParameterFileVariable Then
            Return Command.userSharedParsFile
        ElseIf setZentaDexUserSharedParameterVariable Then
            Try
                ' The current file is captured only when it is not already the fixed file, so a
                ' repeated capture cannot overwrite the remembered user path with the add-in's
                ' own.
                If MYactiveApp.app.SharedParametersFilename <> Command.arSharedParsFile Then
                    Command.userSharedParsFile = MYactiveApp.app.SharedParametersFilename
                End If
                Return True
            Catch ex As Exception
                MsgBox("Failed to get parameter file: " & MYactiveApp.app.SharedParametersFilename)
                Return False
            End Try
        ElseIf setToUserSharedParFile Then
            Try
                MYactiveApp.app.SharedParametersFilename = Command.userSharedParsFile
                Return True
            Catch ex As Exception
                MsgBox("Failed to set parameter file to: " & Command.userSharedParsFile)
                Return False
            End Try
        Else
            Try
                MYactiveApp.app.SharedParametersFilename = Command.arSharedParsFile
                Return True
            Catch ex As Exception
                MsgBox("Failed to set parameter file to: " & Command.arSharedParsFile)
                Return False
            End Try
        End If
    End Function
    ''' <summary>
    ''' Collects every View element in the document and returns the first one whose name matches
    ''' ignoring case, or Nothing when none matches.
    ''' </summary>
    Public Shared Function setViewByName(ByVal vName As String, ByVal doc As Autodesk.Revit.DB.Document) As Autodesk.Revit.DB.View
        Dim filter As New ElementClassFilter(GetType(View))
        Dim Collector As New FilteredElementCollector(doc)
        Collector.WherePasses(filter)
        Dim elements As ICollection(Of Element) = Collector.ToElements()
        For Each el As Element In elements
            Dim v As View = el
            On Error Resume Next
            If TypeOf v Is ViewSheet Then
                Dim sheet As ViewSheet = v
                If LCase(sheet.Name) = LCase(vName) Then
                    Return sheet
                End If
            Else
                If LCase(v.Name) = LCase(vName) Then
                    Return v
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' A Nothing name defaults to "A1", matching ignores case, and an unrecognised name returns
    ''' Nothing. ISO sizes are listed in millimetres and the ANSI and ARCH sizes in inches.
    ''' </summary>
    Public Shared Function sheetSize(ByVal sheetSizeName As String) As Double()
        'Returns a numeric XY array of sheetsizes for A0 to A4 imperial and metric sizes
        If sheetSizeName Is Nothing Then
            sheetSizeName = "A1"
        End If
        Select Case sheetSizeName.ToUpper
            Case "A0"
                Return sheetSizeNative("1189,841")
            Case "A1"
                Return sheetSizeNative("841,594")
            Case "A2"
                Return sheetSizeNative("594,420")
            Case "A3"
                Return sheetSizeNative("420,297")
            Case "A4"
                Return sheetSizeNative("297,210")
            Case "B1"
                Return sheetSizeNative("1000,707")
            Case "ANSI F"
                Return sheetSizeNative("40,28")
            Case "ANSI E"
                Return sheetSizeNative("44,34")
            Case "ANSI D"
                Return sheetSizeNative("34,22")
            Case "ANSI C"
                Return sheetSizeNative("22,17")
            Case "ARCH F"
                Return sheetSizeNative("42,30")
            Case "ARCH E"
                Return sheetSizeNative("48,36")
            Case "ARCH D"
                Return sheetSizeNative("36,24")
            Case "ARCH C"
                Return sheetSizeNative("24,18")
            Case "ARCH B"
                Return sheetSizeNative("18,12")
            Case "ARCH A"
                Return sheetSizeNative("12,9")
        End Select
        Return Nothing
    End Function
    Public Shared Function sheetSizeNative(ByVal xyval As String) As Double()
        'Returns a numeric XY array of sheetsizes for A0 to A4 imperial and metric sizes
        Dim vals As String() = xyval.Split(",")
        Dim v(1) As Double
        ' The first value's size decides the unit, because the largest inch size listed is 48 and
        ' the smallest millimetre size is 210. For example, "36,24" becomes 3 by 2 feet, while
        ' "297,210" goes through mm2f.
        If CDbl(vals(0)) > 100 Then
            v(0) = mm2f(CDbl(vals(0)))
            v(1) = mm2f(CDbl(vals(1)))
        Else
            v(0) = CDbl(vals(0)) / 12
            v(1) = CDbl(vals(1)) / 12
        End If

        Return v
    End Function
    ''' <summary>
    ''' catName is emptied and passed to getCat along with the original text in s. The function
    ''' returns Nothing for an unknown category, an empty string when nothing changed, and otherwise
    ''' one "Name{..." line per change.
    ''' </summary>
    Public Shared Function showCategory(ByVal catName As String, ByVal view As View, Optional ByVal subcatWild As String = Nothing, Optional ByVal makeVisible As Boolean = False) As String
        'Show given category name in the given view
        Dim s As String = catName
        catName = ""

        Dim scatID As BuiltInCategory = BuiltInCategory.INVALID
        Dim catg As Category = getCat(s, catName, Nothing, scatID)
        If catg Is Nothing Then
            Return Nothing
        End If
        Dim ret As String = ""
        ' For a category that is already visible, only the subcategories whose names contain
        ' subcatWild (ignoring case) and allow visibility control are switched on. A hidden
        ' category is left alone unless makeVisible is set.
        If catg.Visible(view) Then
            If subcatWild IsNot Nothing And catg.SubCategories IsNot Nothing Then
                For Each scat As Category In catg.SubCategories
                    If scat.Name.ToLower.Contains(subcatWild.ToLower) And scat.AllowsVisibilityControl(view) Then
                        If Not scat.Visible(view) Then
                            scat.Visible(view) = True
                            ret = ret & scat.Name & "{Sub Category of " & catg.Name & " made visible" & vbCrLf
                        End If
                    End If
                Next
            End If

            Return ret
        End If
        If makeVisible Then
            catg.Visible(view) = True
            ret = ret & catg.Name & "{Made visible" & vbCrLf
            If subcatWild IsNot Nothing And catg.SubCategories IsNot Nothing Then
                For Each scat As Category In catg.SubCategories
                    If scat.Name.ToLower.Contains(subcatWild.ToLower) And scat.AllowsVisibilityControl(view) Then
                        If Not scat.Visible(view) Then
                            scat.Visible(view) = True
                            ret = ret & scat.Name & "{Sub Category of " & catg.Name & " made visible" & vbCrLf
                        End If
                    End If
                Next
            End If

        End If

        Return ret
    End Function
    ''' <summary>
    ''' Null elements and elements without a category are skipped. One failure shows a message and
    ''' makes the result False, but the loop still continues through the remaining elements.
    ''' </summary>
    Public Shared Function showElementCategory(ByVal v As View, ByVal es As ElementSet) As Boolean
        showElementCategory = True
        For Each e As Element In es
            If e Is Nothing Then
            Else
                Try
                    If e.Category Is Nothing Then
                    ElseIf e.Category.AllowsVisibilityControl(v) Then
                        e.Category.Visible(v) = True
                    End If
                Catch ex As Exception
                    showElementCategory = False
                    MsgBox("Failed setting category " & e.Name.myWrap("""", False, False) & " to visible in view " & v.Name.myWrap("""", False, False))
                End Try
            End If
        Next
    End Function
    ''' <summary>
    ''' Groups the rows by their first ignoreValsFrom fields and appends a count to each. With total
    ''' set, the later fields are summed across rows with the same key fields. For example, with key
    ''' width 1, the rows "a,2", "b,5", "a,3" and a trailing empty row give "a,5,2", "a,3,1" and
    ''' "b,5,1", because each row only looks ahead for matches.
    ''' </summary>
    Public Shared Function sortAndCount(ByVal ulist As String, ByVal ignoreValsFrom As Integer,
                               Optional ByVal total As Boolean = False,
                                Optional ByVal fieldsplitchar As String = ",",
                                Optional ByVal rowSplitChar As String = vbCrLf)
        'sort the input string exept for up to ignoreValsFrom field of each line (
        'total fields (after ignorevalsfrom) if Total is true 
        Dim l As Integer
        Dim sl As New SortedList
        Dim rows As String() = ulist.Split(rowSplitChar)
        Dim val As String
        Dim times As Integer
        ' The last split piece is never read, which matches input that ends with a row separator.
        For i = 0 To rows.GetUpperBound(0) - 1
            If Not String.IsNullOrWhiteSpace(rows(i)) Then
                Dim vals As String() = rows(i).Split(fieldsplitchar)
                ' tots holds one slot per field after the key fields. A field that is not numeric
                ' stays 0 and keeps its original text when the row is rebuilt.
                Dim tots(vals.GetUpperBound(0) - ignoreValsFrom) As Double
                times = 1
                Dim k As Integer = 0

                For n = ignoreValsFrom To vals.GetUpperBound(0)
                    Try
                        tots(k) = CDbl(vals(n))
                    Catch ex As Exception

                    End Try
                    k += 1
                Next
                For l = i + 1 To rows.GetUpperBound(0) - 1
                    Dim matchrows As String() = rows(l).Split(fieldsplitchar)
                    Dim match As Boolean = True
                    For j = 0 To ignoreValsFrom - 1
                        ' A row with fewer fields than the key width never matches.
                        If j > matchrows.GetUpperBound(0) OrElse vals(j) <> matchrows(j) Then
                            match = False
                        End If
                    Next
                    If match Then
                        Dim z As Integer
                        times += 1
                        If total Then
                            z = 0
                            For m = ignoreValsFrom To vals.GetUpperBound(0)
                                Try
                                    tots(z) += CDbl(matchrows(m))
                                Catch ex As Exception
                                End Try
                                z += 1
                            Next
                        End If
                    End If
                Next
                '******end of matches, if total then for each field after ignorevalsfrom, show total
                k = 0
                For p = ignoreValsFrom To vals.GetUpperBound(0)
                    If tots(k) <> 0 Then
                        vals(p) = tots(k).ToString
                    Else
                        vals(p) = vals(p)
                    End If
                    k += 1
                Next

                val = arrayToString(vals, fieldsplitchar, False)
                ' When two rows rebuild to the same text, the first one's count is kept.
                If Not sl.ContainsKey(val) Then
                    sl.Add(val, times)
                End If

            End If
        Next
        Dim uu As String = ""
        For i = 0 To sl.Count - 1
            If sl.GetKey(i) <> "" Then
                ' SortedList orders the keys as text, so 10 comes before 9.
                uu = uu & sl.GetKey(i).ToString & fieldsplitchar & sl.GetByIndex(i).ToString & rowSplitChar
            End If
        Next

        Return uu

    End Function
    ''' <summary>
    ''' Counts exact duplicate lines and blanks each later copy so that it is counted only once. For
    ''' example, "x", "y", "x" gives "x,2" and "y,1", ordered by text.
    ''' </summary>
    Public Shared Function sortAndCount(ByVal ulist As String, Optional ByVal splitChar As String = vbCrLf)
        Dim l As Integer
        Dim sl As New SortedList
        Dim rows As String() = ulist.Split(New String() {splitChar}, StringSplitOptions.None)
        For i = 0 To rows.GetUpperBound(0)
            Dim t As String = rows(i)
            If t <> "" Then
                Dim times As Integer = 1
                For l = i + 1 To rows.GetUpperBound(0)
                    If t = rows(l) Then
                        times += 1
                        rows(l) = ""
                    End If
                Next
                If Not sl.Contains(t) Then
                    sl.Add(t, times)

                End If
            End If
        Next

        Dim u As String = ""
        For i = 0 To sl.Count - 1
            If sl.GetKey(i) <> "" Then
                u = u & sl.GetKey(i).ToString & "," & sl.GetByIndex(i).ToString & splitChar
            End If

        Next
        Return u
    End Function
    ''' <summary>
    ''' Writes each entry as prefix, key, field separator, value and row separator, in key order.
    ''' </summary>
    Public Shared Function sortedListToString(ByVal sl As SortedList, Optional fieldSplit As String = ",", Optional ByVal rowSplit As String = vbCrLf, Optional ByVal prefix As String = "") As String
        Dim u As String = ""
        For i = 0 To sl.Count - 1
            u = u & prefix & sl.GetKey(i).ToString & fieldSplit & sl.GetByIndex(i).ToString & rowSplit
        Next
        Return u
    End Function
    ''' <summary>
    ''' Trims each entry, drops duplicates and skips the final piece, then rebuilds the text in
    ''' sorted order. With keyed set, sorting still uses the whole entry, and each output entry is
    ''' cut by trimRold at two past the index of keySplitChar.
    ''' </summary>
    Public Shared Function sortList(ByVal ulist As String, Optional ByVal splitChar As String = vbCrLf, Optional ByVal keyed As Boolean = False, Optional keySplitChar As String = ":") As String
        Dim l As Integer = 0
        If ulist Is Nothing Then
            Return ""
        End If
        Dim vv As String() = ulist.Split(splitChar)
        For l = 0 To vv.GetUpperBound(0)
            vv(l) = vv(l).Trim
        Next
        Dim i As Integer
        Dim sl As New SortedList
        For i = 0 To UBound(vv) - 1
            Try
                If sl.ContainsKey(vv(i)) Then 'no duplicates in SortedList

                Else
                    sl.Add(vv(i), i)
                End If
            Catch ex As Exception

            End Try
        Next
        Dim u As String = ""
        For i = 0 To sl.Count - 1
            If sl.GetKey(i) <> "" Then
                If Not keyed Then
                    u = u & sl.GetKey(i).ToString & splitChar
                Else
                    Dim t As String = sl.GetKey(i)
                    Dim ii As Integer = t.IndexOf(keySplitChar)
                    u = u & trimRold(t, ii + 2) & splitChar

                End If
            End If
        Next
        Return trimEnd(u, splitChar)
    End Function
    ''' <summary>
    ''' Splits on carriage returns and strips the line feed left at the start of each following
    ''' piece, then removes quotes. The last piece is skipped. SortedList rejects a duplicate key,
    ''' and that rejection is caught, so duplicates are dropped even when noDuplicates is off.
    ''' </summary>
    Public Shared Function sortList2(ByVal ulist As String, Optional ByVal noDuplicates As Boolean = False, Optional ByVal noNull As Boolean = False) As SortedList
        Dim vv As String() = ulist.Split(vbCr)
        Dim i As Integer
        Dim sl As New SortedList
        For i = 0 To UBound(vv) - 1
            Try
                If String.IsNullOrEmpty(vv(i)) Then

                    Continue For
                End If
                If Asc(vv(i).Substring(0, 1)) = 10 Then
                    vv(i) = Right(vv(i), Len(vv(i)) - 1)
                End If
                Dim val As String = stripQuote(vv(i))
                If noDuplicates Then
                    If sl.Contains(val) Then
                        Continue For
                    End If
                End If
                If noNull And String.IsNullOrEmpty(val) Then
                    Continue For
                End If
                sl.Add(val, val)
            Catch ex As Exception

            End Try
        Next
        Return sl
    End Function
    ''' <summary>
    ''' Each line's sort key is the value from sortValue followed by the trimmed line. Lines with
    ''' equal sort values therefore order by their text, and identical lines collide on Add and are
    ''' dropped.
    ''' </summary>
    Public Shared Function sortListNumeric(ByVal ulist As String, Optional ByVal splitChar As String = vbCrLf, Optional ByVal fieldSplitChar As String = ",", Optional ByVal keyed As Boolean = False, Optional ByVal keysSplitChar As String = ":", Optional sortByField As Integer = 1) As String
        Dim i As Integer

        If String.IsNullOrWhiteSpace(ulist) Then
            Return ""
        End If
        Dim sl As New SortedList
        ulist = ulist.Replace("""", "").Trim
        Dim List As String() = ulist.Split(splitChar)

        ' numericSortrequired inspects all lines first, and its result is passed to every
        ' sortValue call so that all keys are built the same way.
        Dim frac As Boolean = numericSortrequired(List, sortByField, fieldSplitChar)


        For i = 0 To UBound(List)
            Try
                If String.IsNullOrWhiteSpace(List(i)) Then
                    Continue For
                Else
                    Dim ss As String = sortValue(List(i), sortByField, fieldSplitChar, keyed, keysSplitChar, 4, frac)

                    ' A line for which sortValue returns Nothing is left out of the output.
                    If ss IsNot Nothing Then
                        sl.Add(ss & List(i).Trim, List(i).Trim)
                    End If
                End If
            Catch ex As Exception

            End Try

        Next


        Dim u As String = ""
        For i = 0 To sl.Count - 1

            ' The output lists the trimmed original lines in key order, without the sort prefix.
            u = u & sl.GetByIndex(i).ToString & splitChar

        Next
        Return trimEnd(u, splitChar)
    End Function
End Class
