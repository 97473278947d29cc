' Extension helpers for Revit elements, geometry, string arrays, dates, Word fields and WinForms
' controls, each working on its own input with no shared state. Several helpers strip, replace or
' reorder entries in strings, one-dimensional arrays and two-dimensional string tables. Others
' rebuild Revit objects: a dimension is recreated without its zero-length segments, a curve is
' sampled into points, and a vertical face is reduced to a line. Many return Nothing or the
' untouched input when given Nothing, instead of throwing.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.UI.Selection
Imports DocumentFormat.OpenXml
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.Win32
Imports System.Windows.Forms

Partial Module ExtensionsModule

    <System.Runtime.CompilerServices.Extension>
    Public Function myRemoveMaterial(mats As List(Of Material), mat As Material) As List(Of Material)
        If mats Is Nothing Then Return mats
        If mat Is Nothing Then Return mats
        Dim out As New List(Of Material)
        For Each m In mats
            If Not m.Id.IntegerValue = mat.Id.IntegerValue Then
                out.Add(m)
            End If
        Next
        Return out
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myRemoveTailingBlankRows(s(,) As String, checkcol As Integer) As String(,)
        If s Is Nothing Then Return Nothing
        Dim endrow As Integer = s.GetUpperBound(0)
        ' Scanning runs from the last row upward and stops at the first row whose checkcol cell
        ' has text; that row becomes the new last row.
        For I = s.GetUpperBound(0) To 0 Step -1
            ' Only column checkcol decides whether a row is blank. If every row is blank, or the last row
            ' is filled, the same array comes back.
            If Not String.IsNullOrWhiteSpace(s(I, checkcol)) Then
                endrow = I
                Exit For
            End If
        Next
        If endrow.Equals(s.GetUpperBound(0)) Then Return s
        ' With five rows where only rows 0 to 2 have text in checkcol, endrow is 2 and a three-row
        ' array with every original column is built and filled.
        Dim out(endrow, s.GetUpperBound(1)) As String
        For I = 0 To endrow
            For j = 0 To s.GetUpperBound(1)
                out(I, j) = s(I, j)
            Next
        Next
        Return out
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myremovevals(value As String(), vals As String(), Optional asList As Boolean = False)
        Dim myList As List(Of String) = value.ToList
        For Each v In vals
            If myList.Contains(v) Then myList.Remove(v)
        Next
        If asList Then
            Return myList
        Else
            Return myList.ToArray
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myRemoveZeroSegments(d As Dimension) As Dimension
        If d Is Nothing Then Return Nothing
        If d.NumberOfSegments < 1 Then Return d
        Dim segs As DimensionSegmentArray = d.Segments
        Dim cnt As Integer = 0
        Dim deletesegs As New List(Of Integer)
        For Each s As DimensionSegment In segs
            ' Segment k lies between references k and k+1, so index k+1 is recorded and that
            ' reference is later left out; segment values within 1e-8 of zero count as zero.
            If nearlyequals(s.Value.Value, 0, 0.00000001) Then deletesegs.Add(cnt + 1)
            cnt += 1
        Next
        If deletesegs.Count > 0 Then
            Dim refs As New ReferenceArray
            Dim cnt2 As Integer = 0
            For Each r As Reference In d.References
                If Not deletesegs.Contains(cnt2) Then
                    refs.Append(r)
                End If
                cnt2 += 1
            Next
            Dim l As Line = d.Curve
            Try
                Dim nd As Dimension = dims.CreateDimensionElement(myGetElement(d.OwnerViewId, Nothing), l, refs, d.DimensionType, False, False, False)
                If nd Is Nothing Then Return d
                Dim t As New Transaction(d.Document, "Delete Old Dimension")
                ' A transaction is opened only when the document is not already modifiable, so the
                ' delete also works inside a caller's open transaction; it is committed only if it
                ' was started here.
                If Not d.Document.IsModifiable Then
                    t.Start()
                End If
                d.Document.Delete(d.Id)
                If t.HasStarted Then
                    t.Commit()
                End If
                Return nd
            Catch ex As Exception
                Debug.Print("Failed")
                Return d
            End Try
        Else
            Return d
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myRepeat(value As String, Optional repeat As Integer = 2) As String
        For I = 1 To repeat
            myRepeat += value
        Next
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myReplace(ByRef v As String(,), s1 As String, s2 As String) As Boolean
        For I As Integer = 0 To v.GetUpperBound(0)
            For j As Integer = 0 To v.GetUpperBound(1)
                v(I, j) = v(I, j).Replace(s1, s2)
            Next
        Next
        Return True
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myReplace(ByVal s As String, old As String, repWith As String, Optional firstOnly As Boolean = True, Optional replaceLast As Boolean = False) As String
        If String.IsNullOrEmpty(old) Then Return s
        If Not firstOnly Then Return s.Replace(old, repWith)
        If Not replaceLast Then
            Dim idx As Integer = s.IndexOf(old)
            If idx = -1 Then Return s
            Dim idx2 As Integer = s.LastIndexOf(old)
            ' When the first and last index match there is only one occurrence, so a plain Replace
            ' yields the same result as splicing.
            If idx = idx2 Then
                Return s.Replace(old, repWith)
            Else
                Dim l As Integer = old.Length
                Dim p1 As String = s.Substring(0, idx)
                Dim p2 As String = s.Substring(idx + l)
                Return p1 & repWith & p2
            End If
        Else
            Dim idx As Integer = s.LastIndexOf(old)
            If idx = -1 Then Return s
            Dim idx2 As Integer = s.IndexOf(old)
            If idx = idx2 Then
                Return s.Replace(old, repWith)
            Else
                Dim l As Integer = old.Length
                Dim p1 As String = s.Substring(0, idx)
                Dim p2 As String = s.Substring(idx + l)
                Return p1 & repWith & p2
            End If
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myRound(num As String, Optional useFirstNVals As Integer = 3) As String
        If myContainsQuotes(num) Then Return num
        If num.Contains(".") Then
            Dim idx As Integer = num.IndexOf(".")
            num = num.Substring(0, idx)
        End If
        If num.Length > useFirstNVals Then
            Dim l As Integer = num.Length
            Dim newstr As String = num.Substring(0, useFirstNVals)
            For I = newstr.Length To l - 1
                newstr += "0"
            Next
            num = newstr
        End If
        Return num
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myrowtoSingleArray(value As String(,), row As Integer, Optional startcol As Integer = 0, Optional endcol As Integer = -1) As String()
        If endcol = -1 Then
            endcol = value.GetUpperBound(1)
        End If
        Dim vals(endcol - startcol) As String
        For I = startcol To endcol
            vals(I - startcol) = value(row, I)
        Next
        Return vals
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myrowtostring(value As String(,), row As Integer, Optional startcol As Integer = 0,
                                  Optional endcol As Integer = -1, Optional sepChar As String = "{") As String
        If endcol = -1 Then
            endcol = value.GetUpperBound(1)
        End If
        Dim vals As String = ""
        For I = startcol To endcol
            vals += value(row, I) & sepChar
        Next
        Return trimEnd(vals, sepChar)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function mySelectAll(ByRef lb As Forms.CheckedListBox, Optional deselect As Boolean = False) As String
        For I As Integer = 0 To lb.Items.Count - 1
            lb.SetItemChecked(I, Not deselect)
        Next
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function mySetZ(ByRef pt As XYZ, newZ As Double) As XYZ
        If pt Is Nothing Then Return Nothing
        pt = New XYZ(pt.X, pt.Y, newZ)
        Return pt
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function mySortArray(value() As String, Optional startSort As Integer = 0) As String()
        If value Is Nothing Then Return Nothing
        ' Entries from startSort on are gathered into a list and sorted, duplicates included.
        Dim sList As New List(Of String)
        For I As Integer = startSort To value.GetUpperBound(0)
            sList.Add(value(I))
        Next
        ' The sort uses the default string comparer; entries before startSort stay where they are,
        ' and the same array instance is returned.
        sList.Sort()
        For I As Integer = 0 To sList.Count - 1
            value(I + startSort) = sList.ElementAt(I)
        Next
        Return value
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function mySortArray(value(,) As String, Optional startSort As Integer = 0, Optional sortCol As Integer = 0) As String(,)
        If value Is Nothing Then Return Nothing
        Dim sList As New SortedList(Of String, List(Of String))
        For I As Integer = startSort To value.GetUpperBound(0)
            ' The row is copied before a Nothing key cell is set to " " in the source array, so
            ' the moved row still carries Nothing in that cell.
            Dim mystring As New List(Of String)
            For J As Integer = 0 To value.GetUpperBound(1)
                mystring.Add(value(I, J))
            Next
            If value(I, sortCol) Is Nothing Then value(I, sortCol) = " "
            Dim ksort As String = value(I, sortCol).myPadAllNums(16)
            ' SortedList refuses duplicate keys, so a clashing key is passed through myIncrement
            ' until it is unique; rows with equal sort text are therefore all kept, not lost.
            Do Until Not sList.ContainsKey(ksort)
                ksort = myIncrement(ksort, 1, True, True)
            Loop
            sList.Add(ksort, mystring)
        Next
        For I As Integer = 0 To sList.Count - 1
            Dim el As List(Of String) = sList.ElementAt(I).Value
            For J As Integer = 0 To el.Count - 1
                value(I + startSort, J) = el.ElementAt(J)
            Next
        Next
        Return value
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function mySortSplit(str As String, Optional splitChar As String = "/") As String
        If String.IsNullOrWhiteSpace(str) Then Return Nothing
        If str.Contains(splitChar) Then
            Dim al() As String = str.Split(splitChar)
            Dim sl As New SortedList
            For I As Integer = 0 To al.GetUpperBound(0)
                Dim val As String = al(I)
                If String.IsNullOrWhiteSpace(val) Then Continue For
                Dim val2 As String = val.myPadAllNums(16)
                If Not sl.ContainsKey(val2) Then sl.Add(val2, val)
            Next
            str = ""
            For Each s As String In sl.Values
                str += s & splitChar
            Next
            Return trimEnd(str, splitChar)
        End If
        Return str
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myStringasInteger(str As String) As Integer
        If str Is Nothing Then Return Nothing
        If IsNumeric(str) Then
            Return CInt(str)
        Else
            Return 0
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myStringasInt64(str As String) As Long
        If str Is Nothing Then Return Nothing
        If IsNumeric(str) Then
            Return CLng(str)
        Else
            Return 0
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myStripNumber(value As String, Optional bracket As String = "(",
                                  Optional mustHaveBracket As Boolean = True) As String
        If String.IsNullOrWhiteSpace(value) Then Return value
        If mustHaveBracket And Not value.Contains(bracket) Then Return value
        Dim lastnum As String = Utils.findLastNum(value, 1, False)
        Dim out As String = ""
        If Not lastnum Is Nothing Then
            If Not String.IsNullOrWhiteSpace(bracket) Then
                If value.Contains(bracket) Then
                    out = value.Substring(0, value.IndexOf(bracket))
                Else
                    out = value.Substring(0, value.IndexOf(lastnum))
                End If
            Else
                out = value.Substring(0, value.IndexOf(lastnum))
            End If
        Else
            out = value
        End If
        If Not String.IsNullOrWhiteSpace(out) And value.Length - out.Length < 5 Then Return out
        Return value
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myIsSubFam(ele As Element) As Boolean
        Dim f As FamilyInstance = TryCast(ele, FamilyInstance)
        If f Is Nothing Then Return False
        Return Not f.SuperComponent Is Nothing
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function mySuperComponentFamilyID(ele As Element) As ElementId
        Dim f As FamilyInstance = TryCast(ele, FamilyInstance)
        If f Is Nothing Then Return Nothing
        If f.SuperComponent Is Nothing Then Return Nothing
        Return TryCast(f.SuperComponent, FamilyInstance).Symbol.Family.Id
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function mySuperComponentFamilyInstanceID(ele As Element) As ElementId
        Dim f As FamilyInstance = TryCast(ele, FamilyInstance)
        If f Is Nothing Then Return Nothing
        If f.SuperComponent Is Nothing Then Return Nothing
        ' Climbs SuperComponent links until an instance with no parent is reached, so the Id
        ' returned is that of the outermost host.
        Do Until f.SuperComponent Is Nothing
            f = TryCast(f.SuperComponent, FamilyInstance)
        Loop
        Return f.Id
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myTesselateForSiteByDist(c As Curve, Optional dist As Double = 4,
                                             Optional ByRef pts As List(Of XYZ) = Nothing) As List(Of XYZ)
        If pts Is Nothing Then pts = New List(Of XYZ)
        Dim listToRtn As New List(Of XYZ)
        ' An unbound curve is bounded to the parameter range 0 to 1 and dist is zeroed, so the
        ' count of points from Tessellate sets the number of samples instead of the length.
        If Not c.IsBound Then
            c.MakeBound(0, 1)
            dist = 0
        End If
        Dim totNum As Integer = c.Tessellate.Count - 1
        ' The division is converted to Integer with rounding: length 10 with dist 4 gives 2.5,
        ' which rounds to 2, so points are taken at normalized parameters 0, 0.5 and 1.
        If Not dist = 0 Then totNum = c.ApproximateLength / dist
        If totNum < 1 Then totNum = 1
        For J As Double = 0 To totNum
            Dim uvalue As Double = J / totNum
            Dim pt As XYZ = c.ComputeDerivatives(uvalue, True).Origin
            If Not pts.Contains(pt, New XyzXYOnlyEqualityComparer) Then pts.Add(pt)
        Next
        Return pts
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myDateasString(dateIn As Date) As String
        Return dateIn.Day & "|" & dateIn.Month & "|" & dateIn.Year
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myTexttoDate(str As String) As Date
        If str Is Nothing Then Return Nothing
        If str.Contains("|") Then
            Dim myArr As String() = str.Split("|")
            ' Parts are read as day|month|year, the order myDateasString writes.
            Return New Date(year:=myArr(2), month:=myArr(1), day:=myArr(0))
        End If
        str = str.ToUpper.Replace("P.M.", "PM").Replace("A.M.", "AM")
        Try
            Return CDate(str)
        Catch ex As Exception
            ' When CDate fails, the first two parts are swapped and CDate is tried again, so
            ' day-first text becomes month-first. Any failure on that retry is outside the Try and
            ' reaches the caller; text with no separator, or with fewer than three parts, gives
            ' Nothing.
            Dim s As String = "/"
            Dim strArr As String() = Nothing
            If str.Contains("/") Then
                strArr = str.Split("/")
                s = "/"
            ElseIf str.Contains("\") Then
                strArr = str.Split("\")
                s = "\"
            ElseIf str.Contains("-") Then
                strArr = str.Split("-")
                s = "-"
            End If
            If strArr IsNot Nothing Then
                If strArr.GetUpperBound(0) >= 2 Then
                    Dim newstr As String = strArr(1) & s & strArr(0) & s
                    For I = 2 To strArr.GetUpperBound(0)
                        newstr &= strArr(I) & s
                    Next
                    Return CDate(trimEnd(newstr, s))
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myToIdList(el As List(Of Element)) As List(Of ElementId)
        Dim ids As New List(Of ElementId)
        For Each e As Element In el
            If e Is Nothing Then Continue For
            ids.Add(e.Id)
        Next
        Return ids
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myToList(flds As Microsoft.Office.Interop.Word.Fields)
        Dim lst As New List(Of Microsoft.Office.Interop.Word.Field)
        For Each f As Microsoft.Office.Interop.Word.Field In flds
            If f.Type = Microsoft.Office.Interop.Word.WdFieldType.wdFieldMergeField Then lst.Add(f)
        Next
        Return lst
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myToList(vss As ViewSet, Optional asElement As Boolean = False)
        If asElement Then
            Dim oList As New List(Of Element)
            Dim vssIterator As ViewSetIterator = vss.ForwardIterator()
            vssIterator.Reset()
            While vssIterator.MoveNext()
                If Not TryCast(vssIterator.Current, Autodesk.Revit.DB.Element).Name.Contains("{") Then
                    oList.Add(vssIterator.Current)
                End If
            End While
            Return oList
        Else
            Dim oList As New List(Of Autodesk.Revit.DB.View)
            Dim vssIterator As ViewSetIterator = vss.ForwardIterator()
            vssIterator.Reset()
            While vssIterator.MoveNext()
                If Not TryCast(vssIterator.Current, Autodesk.Revit.DB.Element).Name.Contains("{") Then
                    oList.Add(vssIterator.Current)
                End If
            End While
            Return oList
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myTrimBetween(str As String, open As String, close As String) As String
        If String.IsNullOrWhiteSpace(str) Then Return ""
        If Not str.Contains(open) And Not str.Contains(close) Then Return str
        Dim idxO As Integer = 0
        Dim idxC As Integer = str.Length
        If str.Contains(open) Then idxO = str.IndexOf(open) + 1
        If str.Contains(close) Then idxC = str.IndexOf(close)
        Try
            Return str.Substring(idxO, idxC - idxO)
        Catch ex As Exception

        End Try
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myUVtoXYZ(value As UV) As XYZ
        If value Is Nothing Then Return Nothing
        Return New XYZ(value.U, value.V, 0)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myValidFileName(f As String, Optional newChar As String = "-") As String
        If f Is Nothing Then Return Nothing
        ' Each character that Path.GetInvalidFileNameChars reports is replaced with newChar.
        For Each c2 As Char In System.IO.Path.GetInvalidFileNameChars
            If f.Contains(c2) Then f = f.Replace(c2, newChar)
        Next
        Return f
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myValidViewName(f As String, Optional newChar As String = "-", Optional revitNameFixer As Boolean = True, Optional trimEnd As Boolean = True) As String
        ' Names that NamingUtils accepts come back as they are, with no trimming; the rest have
        ' each listed character replaced with newChar, then are trimmed at both ends when trimEnd
        ' is set.
        If NamingUtils.IsValidName(f) Then Return f
        Dim badChars() As Char = {"\", ":", "{", "}", "[", "]", ";", "<", ">", "?", "`", "~", "|"}
        For Each c2 As Char In badChars
            If f.Contains(c2) Then f = f.Replace(c2, newChar)
        Next
        If trimEnd Then
            Return f.Trim
        End If
        Return f
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myValue(dgc As DataGridViewCell) As String
        If dgc Is Nothing Then Return ""
        If dgc.Value Is Nothing Then Return ""
        Return dgc.Value.ToString
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function myVerticalFaceAsLine(f As Face, Optional zValue As Double = 0, _
                                         Optional shortened As Boolean = False, Optional shortenBy As Double = 0.01) As Line
        If f Is Nothing Then Return Nothing
        Dim planarface As PlanarFace = TryCast(f, PlanarFace)
        If planarface Is Nothing Then Return Nothing
        Dim lpts As List(Of XYZ) = getListFacePoints(f)
        Dim midPt As XYZ = myGetMidPt(lpts)
        midPt = New XYZ(midPt.X, midPt.Y, zValue)
        Dim nPts As New List(Of XYZ)
        For Each p In lpts
            Dim newpt As New XYZ(p.X, p.Y, zValue)
            nPts.Add(newpt)
        Next
        Dim startdir As XYZ = nPts(0).Subtract(midPt).Normalize
        Dim enddir As XYZ = startdir.Negate
        Dim maxdist1 As Double = 0
        Dim maxdist2 As Double = 0
        Dim maxPt1 As XYZ = Nothing
        Dim maxPt2 As XYZ = Nothing
        For Each n In nPts
            Dim myline As Line = Line.CreateBound(midPt, n)
            Dim len As Double = myline.Length
            If nearlyequals(myline.Direction, startdir, 0.001, False, False, -1) Then
                If len > maxdist1 Then
                    maxdist1 = len
                    maxPt1 = n
                End If
            Else
                If len > maxdist2 Then
                    maxdist2 = len
                    maxPt2 = n
                End If
            End If
        Next
        If Not maxPt1 Is Nothing And Not maxPt2 Is Nothing Then
            ' Shortening moves each end back toward the midpoint by shortenBy, so the line loses
            ' twice shortenBy in total.
            If shortened Then
                maxPt1 = maxPt1.Subtract(startdir.Multiply(shortenBy))
                maxPt2 = maxPt2.Subtract(enddir.Multiply(shortenBy))
            End If
            Return Line.CreateBound(maxPt1, maxPt2)
        End If
        ' Reached when every point fell on one side of the midpoint; the user is shown a message
        ' box and Nothing is returned.
        MsgBox("Failed extent of face")
        Return Nothing
    End Function

End Module
