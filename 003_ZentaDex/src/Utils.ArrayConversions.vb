' Shared helpers on Utils that lay string arrays out into pages, turn arrays into CSV text,
' DataTables, sorted lists and joined strings, and work with Revit: collecting elements by kind,
' setting a category's line pattern, weight and colour, and outlining bounding boxes as curves,
' plus a file dialog wrapper. The functions do not call one another. The shared state they touch
' is Command.authlevel, read by the item-limit check, and Command.arSaveTo, which the file browser
' uses as its default folder and rewrites after a confirmed choice. The page layout reads widths
' and heights stored as strings and converts them to numbers implicitly.
Imports System.Windows.Forms
Imports System.IO

Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Linq.Enumerable


Partial Public Class Utils

    ''' <summary>
    ''' Takes an array and converts it into discrete pages.
    ''' </summary>
    ''' <param name="vals">An array of items, each of which need two values: Width and Height.</param>
    ''' <param name="pageWidth">Width of each page, in repsective units.</param>
    ''' <param name="pageHeight">Height of each page, in repsective units.</param>
    ''' <param name="xItemGap">Horizontal gap between items, in repsective units.</param>
    ''' <param name="yItemGap">Vertical gap between items, in repsective units.</param>
    ''' <returns>An augmented array to vals, of each item having: {Width, Height, Xpos, Ypos, row number, item number in row, highest Y value of row, page number}.</returns>
    ''' <remarks>The horizontal position will be left-to-right, while the vertical pos will go first down then along.</remarks>
    Public Shared Function arrayItemsToPages(vals As String(,), pageWidth As Double, pageHeight As Double, xItemGap As Double, yItemGap As Double,
                                             itemGrouping As Integer) As String(,)
        ' Items are taken itemGrouping at a time, and a group is never split across rows. A
        ' group's width is the sum of each item's width plus xItemGap. x grows to the right from
        ' 0, and y starts at 0 and goes negative as rows move down. Any items left over that do
        ' not fill a whole group are placed afterwards as one shorter group.
        Try
            Dim i As Integer = 0 'page bucket count helper
            Dim j As Integer = 0 'item count in a page bucket - used to add header if required
            Dim pCnt As Integer = 0 'total page count
            ' Keeps width and height in columns 0 and 1 and adds columns 2 to 7. Because vals is
            ' ByVal, ReDim Preserve gives this function a new array and leaves the caller's array
            ' its old size, so the returned array is the one that holds the layout.
            ReDim Preserve vals(vals.GetUpperBound(0), 7)
            Dim xpos As Double = 0 'the left position for measurement
            Dim ypos As Double = 0 'the top position for measurement
            Dim highesty As Double = 0 'store the highest y value in current row
            Dim starto As Object = 0
            Dim ynext As Double = 0
            Dim rowstart As Integer = 0
            ' Stops at the last index where a whole group still fits. For example, with 8 items
            ' and a grouping of 3 the loop runs for iii = 0 and 3, and items 6 and 7 are left for
            ' the tail block below.
            For iii As Integer = 0 To vals.GetUpperBound(0) - (itemGrouping - 1) Step itemGrouping
                Dim totw As Double = 0
                Dim highy As Double = 0

                For jjj As Integer = iii To iii + itemGrouping - 1
                    totw += vals(jjj, 0) + xItemGap
                    If vals(jjj, 1) > highy Then highy = vals(jjj, 1)
                Next


                'check a change in x
                If xpos + totw > pageWidth Then
                    '   New page test
                    ypos -= (highesty + yItemGap)
                    ' ypos has already moved down by the previous row's height plus the gap.
                    ' Example: pageWidth 100, xItemGap 10, widths 40, heights 20, grouping 1.
                    ' Items 0 and 1 sit at x 0 and 50. Item 2 would need 100 + 50, so ypos becomes
                    ' -(20 + 5) with yItemGap 5. With pageHeight 200, -25 - 20 - 0 is not below
                    ' -200, so item 2 becomes row 1 at x 0, y -25.
                    If ypos - highesty - ynext < -pageHeight Then
                        pCnt += 1
                        i = 0
                        ypos = 0
                        ynext = 0
                    Else
                        'new row test
                        i += 1
                    End If

                    'update value of previous rows before a change in y occurs
                    For it As Integer = starto To iii - 1
                        ' Back-fills column 6 for the row just closed with that row's final
                        ' height, because its earlier items were written before taller ones were
                        ' seen.
                        vals(it, 6) = highesty
                    Next
                    ' When the second row of a page starts, ynext keeps the first row's height,
                    ' and the page-overflow test then subtracts it as well.
                    If i = 1 Then ynext = highesty
                    'new row, so we set j=0
                    j = 0
                    highesty = 0
                    xpos = 0
                    ' starto marks the first item of the new row, where the next back-fill will
                    ' begin.
                    starto = iii
                    highesty = highy
                Else
                    For jjj As Integer = iii To iii + itemGrouping - 1
                        ' In the same row, the row height grows to this group's tallest item if
                        ' that item is taller.
                        If vals(jjj, 1) > highesty Then highesty = vals(jjj, 1)
                    Next

                End If


                'add data
                For jjj As Integer = iii To iii + itemGrouping - 1
                    ' Column 2 gets the running x. xpos then advances by width plus gap, so the
                    ' next item starts after this one.
                    vals(jjj, 2) = xpos
                    xpos += vals(jjj, 0) + xItemGap
                    vals(jjj, 3) = ypos
                    ' Column 4 is the row within the current page and column 7 is the page, both
                    ' counted from 0. Column 5 counts items along the row across groups and
                    ' restarts at 0 on each new row.
                    vals(jjj, 4) = i
                    vals(jjj, 5) = j
                    j += 1
                    vals(jjj, 6) = highesty
                    vals(jjj, 7) = pCnt
                Next
                ' Ends holding the first index of the last full group, which is used below to tell
                ' whether a partial group remains.
                rowstart = iii
            Next

            ' Gives every item of the final row the last row height.
            For iii As Integer = starto To vals.GetUpperBound(0)
                vals(iii, 6) = highesty
            Next

            ' True when the last full group did not end on the final index, so some items have not
            ' been placed yet.
            If rowstart + itemGrouping - 1 <> vals.GetUpperBound(0) Then
                Dim lastfullset As Integer = vals.GetUpperBound(0)
                ' Rounds the upper bound down to a multiple of itemGrouping, which is where the
                ' partial group begins. An upper bound of 7 with grouping 3 gives 6.
                lastfullset -= lastfullset Mod itemGrouping
                ' With fewer items than one group, lastfullset is 0 and those items are placed as
                ' one final group.
                If lastfullset < 0 Then
                    'no more full sets can be found
                Else
                    ' The tail group goes through the same row and page tests as a full group. If
                    ' it opens a new row, the back-fill covers starto to lastfullset - 1.
                    Dim totw As Double = 0
                    Dim highy As Double = 0
                    For jjj As Integer = lastfullset To vals.GetUpperBound(0)
                        totw += vals(jjj, 0) + xItemGap
                        If vals(jjj, 1) > highy Then highy = vals(jjj, 1)
                    Next


                    'check a change in x
                    If xpos + totw > pageWidth Then
                        '   New page test
                        ypos -= (highesty + yItemGap)
                        If ypos - highesty - ynext < -pageHeight Then
                            pCnt += 1
                            i = 0
                            ypos = 0
                            ynext = 0
                        Else
                            'new row test
                            i += 1
                        End If

                        'update value of previous rows before a change in y occurs
                        For it As Integer = starto To lastfullset - 1
                            vals(it, 6) = highesty
                        Next
                        If i = 1 Then ynext = highesty
                        'new row, so we set j=0
                        j = 0
                        highesty = 0
                        xpos = 0
                        starto = lastfullset
                        highesty = highy
                    Else
                        For jjj As Integer = lastfullset To vals.GetUpperBound(0)
                            If vals(jjj, 1) > highesty Then highesty = vals(jjj, 1)
                        Next
                    End If


                    For jjj As Integer = lastfullset To vals.GetUpperBound(0)
                        vals(jjj, 2) = xpos
                        xpos += vals(jjj, 0) + xItemGap
                        vals(jjj, 3) = ypos
                        vals(jjj, 4) = i
                        vals(jjj, 5) = j
                        j += 1
                        vals(jjj, 6) = highesty
                        vals(jjj, 7) = pCnt
                    Next

                End If

            End If

            Return vals
        Catch ex As Exception
            ' On any error the message and stack trace are shown and every cell is logged as
            ' row,column,value. The function then ends without a Return, so the caller gets
            ' Nothing.
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            For iiii As Integer = 0 To vals.GetUpperBound(0)
                For jjjj As Integer = 0 To vals.GetUpperBound(1)
                    writelog(iiii & "," & jjjj & "," & vals(iiii, jjjj), "", False, False, False, False, False, False)
                Next
            Next
        End Try

    End Function

    ''' <summary>
    ''' Joins one row as CSV text with commas between fields and no trailing comma or line break. A
    ''' Nothing entry becomes an empty field, and embedded quotes are doubled, so a"b is written as
    ''' "a""b".
    ''' </summary>
    Public Shared Function arraytoCSVstring(str() As String) As String
        arraytoCSVstring = ""
        For iii As Integer = 0 To str.GetUpperBound(0)
            Dim field As String = ""
            If str(iii) IsNot Nothing Then field = str(iii).Replace("""", """""")
            ' Quoting is triggered by a comma, a quote or a line break. The quotes are already
            ' doubled, so the field is only wrapped.
            If field.Contains(",") OrElse field.Contains(vbCr) OrElse field.Contains(vbCrLf) OrElse field.Contains("""") OrElse field.Contains(vbLf) Then field = """" & field & """"
            If iii = str.GetUpperBound(0) Then
                arraytoCSVstring &= field
            Else
                arraytoCSVstring = arraytoCSVstring & field & ","
            End If
        Next
    End Function

    ''' <summary>
    ''' Escapes fields the same way as the one-dimensional version, but every row, including the
    ''' last, ends with vbCrLf.
    ''' </summary>
    Public Shared Function arraytoCSVstring(str(,) As String) As String
        arraytoCSVstring = ""
        For iii As Integer = 0 To str.GetUpperBound(0)
            For jjj As Integer = 0 To str.GetUpperBound(1)
                Dim field As String = ""
                If str(iii, jjj) IsNot Nothing Then field = str(iii, jjj).Replace("""", """""")
                If field.Contains(",") OrElse field.Contains(vbCr) OrElse field.Contains(vbCrLf) OrElse field.Contains("""") OrElse field.Contains(vbLf) Then
                    field = """" & field & """"
                End If
                If jjj = str.GetUpperBound(1) Then
                    arraytoCSVstring = arraytoCSVstring & field & vbCrLf
                Else
                    arraytoCSVstring = arraytoCSVstring & field & ","
                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Convert a two-dimensional array into a DataTable
    ''' </summary>
    ''' <param name="arr">Two dimensional array of values to convert to DataTable.</param>
    ''' <param name="header">Column Names if used. If no headers or number does not match number of columns of arr then left blank.</param>
    ''' <returns>DataTable of arr values.</returns>
    Public Shared Function arrayToDataTable(ByVal arr As String(,), Optional ByVal header As String() = Nothing) As DataTable

        'setup datatable
        arrayToDataTable = New DataTable("table")
        Dim column As DataColumn
        Dim row As DataRow

        'add columns to datatable
        For iii As Integer = 0 To arr.GetUpperBound(1)
            column = New DataColumn
            ' Every column is typed as String, whatever the content.
            column.DataType = System.Type.GetType("System.String")
            ' A header entry is used only if it exists at that index and is not Nothing. Otherwise
            ' the name is Column- followed by the zero-based column index.
            If header IsNot Nothing AndAlso iii <= header.GetUpperBound(0) Then
                If header(iii) IsNot Nothing Then
                    column.ColumnName = header(iii)
                Else
                    column.ColumnName = "Column-" & iii.ToString
                End If
            Else
                column.ColumnName = "Column-" & iii.ToString
            End If
            ' Appends hyphens until the name is unique, so headers A, A, A become A, A- and A--.
            ' This also separates a header that matches a generated Column-n name.
            Do Until arrayToDataTable.Columns.Contains(column.ColumnName) = False
                column.ColumnName &= "-"
            Loop
            arrayToDataTable.Columns.Add(column)
        Next

        'add value rows to datatable
        For iii As Integer = 0 To arr.GetUpperBound(0)
            row = arrayToDataTable.NewRow
            For jjj As Integer = 0 To arr.GetUpperBound(1)
                If arr(iii, jjj) IsNot Nothing Then
                    row(jjj) = arr(iii, jjj)
                Else
                    ' Nothing cells are stored as empty strings.
                    row(jjj) = ""
                End If
            Next
            arrayToDataTable.Rows.Add(row)
        Next

    End Function

    ''' <summary>
    ''' Builds a lookup keyed on column 0, with the remaining columns joined by "{" as the value;
    ''' row {k, a, b} gives key k, value a{b. When a key repeats, the first row's value is kept. A
    ''' Nothing array gives an empty list.
    ''' </summary>
    Public Shared Function arraytoSortedList(arr As String(,)) As SortedList(Of String, String)
        arraytoSortedList = New SortedList(Of String, String)
        If arr Is Nothing Then Return arraytoSortedList
        For iii As Integer = 0 To arr.GetUpperBound(0)
            Dim tstr As String = ""
            For jjj As Integer = 1 To arr.GetUpperBound(1)
                tstr = tstr & arr(iii, jjj) & "{"
            Next
            ' Strips every trailing "{", including separators left by empty trailing columns, so
            ' row {k, a, ""} also gives the value a.
            tstr = tstr.trimEnd("{")
            If Not arraytoSortedList.ContainsKey(arr(iii, 0)) Then
                arraytoSortedList.Add(arr(iii, 0), tstr)
            End If
        Next
    End Function

    ''' <summary>
    ''' Nothing entries are skipped and add no separator. Other entries are trimmed unless notrim is
    ''' set and are each followed by splitChar before the end is trimmed.
    ''' </summary>
    Public Shared Function arrayToString(str As String(), Optional splitChar As String = vbCrLf, Optional notrim As Boolean = False) As String
        If str Is Nothing Then Return Nothing
        arrayToString = ""
        For iii As Integer = str.GetLowerBound(0) To str.GetUpperBound(0)
            If str(iii) IsNot Nothing Then
                If notrim Then
                    arrayToString = arrayToString & str(iii) & splitChar
                Else
                    arrayToString = arrayToString & str(iii).Trim & splitChar
                End If
            End If
        Next
        Return arrayToString.trimEnd(splitChar)
    End Function

    ''' <summary>
    ''' Each row's fields are joined by joinfieldChar, and every row, including the last, ends with
    ''' joinLineChar. Empty fields keep their separators so columns line up: {a, "", c} gives a,,c.
    ''' </summary>
    Public Shared Function arrayToString(str As String(,), Optional joinLineChar As String = vbCrLf,
                                         Optional joinfieldChar As String = ",",
                                         Optional ignoreBlankLines As Boolean = False,
                                         Optional dontTrimBlanks As Boolean = False) As String
        If str Is Nothing Then Return Nothing
        arrayToString = ""
        For r = str.GetLowerBound(0) To str.GetUpperBound(0)
            Dim args As String = ""
            For j = str.GetLowerBound(1) To str.GetUpperBound(1)
                If Not String.IsNullOrEmpty(str(r, j)) Then
                    If dontTrimBlanks Then
                        args &= str(r, j)
                    Else
                        args &= str(r, j).Trim
                    End If
                End If
                If j < str.GetUpperBound(1) Then args &= joinfieldChar
            Next
            ' A row counts as blank when it holds nothing but separators. For example, {"", " "}
            ' trims to ",", which is empty once the comma is removed, so the row is dropped when
            ' ignoreBlankLines is True.
            If String.IsNullOrEmpty(args.Replace(joinfieldChar, "")) And ignoreBlankLines Then Continue For
            arrayToString &= args & joinLineChar
        Next
    End Function
    ''' <summary>
    ''' Collects Revit elements for one of a fixed set of names, matched case-insensitively. Any
    ''' other name shows a message and returns Nothing.
    ''' </summary>
    Public Shared Function ArTypeCollector(ByVal tName As String, doc As Document, eleOnly As Boolean,
                                           Optional ByVal SearchString As String = "") As IList(Of Element)
        ArTypeCollector = Nothing
        Dim catFilt As ElementFilter
        Dim taggingfilter As ElementOwnerViewFilter
        Dim secondaryFilt As String = ""

        tName = LCase(tName)
        Dim effil As Autodesk.Revit.DB.FilteredElementCollector = Nothing
        Dim eee As IList(Of Element)
        Select Case tName
            Case "doors"
                catFilt = New Autodesk.Revit.DB.ElementCategoryFilter(BuiltInCategory.OST_Doors)
            Case "walls"
                catFilt = New Autodesk.Revit.DB.ElementCategoryFilter(BuiltInCategory.OST_Walls)
            Case "floors"
                catFilt = New Autodesk.Revit.DB.ElementCategoryFilter(BuiltInCategory.OST_Floors)
            Case "textnote"
                catFilt = New Autodesk.Revit.DB.ElementCategoryFilter(BuiltInCategory.OST_TextNotes)
                ' Text notes and filled regions also get a filter for elements owned by the active
                ' view, plus a substring that the element's name or class name must contain.
                taggingfilter = New ElementOwnerViewFilter(doc.ActiveView.Id)
                secondaryFilt = "textnote"
            Case "ceilings"
                catFilt = New Autodesk.Revit.DB.ElementCategoryFilter(BuiltInCategory.OST_Ceilings)
            Case "fillpatterns"
                catFilt = New Autodesk.Revit.DB.ElementCategoryFilter(BuiltInCategory.OST_FillPatterns)

            Case "linepatterns"
                catFilt = New Autodesk.Revit.DB.ElementClassFilter(GetType(LinePatternElement))
            Case "filledregion"
                catFilt = New Autodesk.Revit.DB.ElementCategoryFilter(BuiltInCategory.OST_FilledRegion)
                taggingfilter = New ElementOwnerViewFilter(doc.ActiveView.Id)
                secondaryFilt = "filled"
            Case Else
                MsgBox("Unhandled type " & tName)
                Exit Function
        End Select
        effil = New FilteredElementCollector(doc)
        ' With eleOnly, element types are excluded. For text notes and filled regions only the
        ' owner-view filter is applied here, so the name test below is what narrows the view's
        ' elements by kind. Without eleOnly, the category filter is used and types are kept.
        If eleOnly Then
            If taggingfilter IsNot Nothing Then
                eee = effil.WherePasses(taggingfilter).WhereElementIsNotElementType.ToElements
            Else
                eee = effil.WherePasses(catFilt).WhereElementIsNotElementType.ToElements
            End If
        Else
            eee = effil.WherePasses(catFilt).ToElements
        End If
        ' Walks backwards so that RemoveAt does not shift elements that have not been checked yet.
        ' An element is kept when its lower-cased name or class name contains secondaryFilt.
        For l = eee.Count - 1 To 0 Step -1
            If InStr(LCase(eee(l).Name), secondaryFilt) = 0 And InStr(LCase(eee(l).GetType.Name), secondaryFilt) = 0 Then eee.RemoveAt(l)
        Next

        Return eee

    End Function

    ''' <summary>
    ''' Sets a category's projection line pattern and returns True only when the pattern id actually
    ''' changes. A blank name, or any name containing "none" in any case, returns False before any
    ''' lookup.
    ''' </summary>
    Public Shared Function assLinePattern(ByRef fdoc As Document, ByRef ii As Category, linePatt As String) As Boolean
        If String.IsNullOrWhiteSpace(linePatt) OrElse linePatt.ToLower.Contains("none") Then Return False
        Dim linePattElId As ElementId

        Dim lp = getLinePatternElementByExactName(linePatt, fdoc, linePattElId)
        ' For "solid", the comparison uses linePattElId, the id passed to the lookup, rather than
        ' the id of a found element.
        If linePatt.ToLower = "solid" Then
            If ii.GetLinePatternId(GraphicsStyleType.Projection).IntegerValue <> linePattElId.IntegerValue Then
                ii.SetLinePatternId(linePattElId, GraphicsStyleType.Projection)
                Return True
            Else
                Return False
            End If
        ElseIf lp IsNot Nothing Then
            ' Compares integer ids so that an unchanged pattern is not reassigned. When no pattern
            ' of that exact name is found, neither branch runs and the function returns False.
            If ii.GetLinePatternId(GraphicsStyleType.Projection).IntegerValue <> lp.Id.IntegerValue Then
                ii.SetLinePatternId(lp.Id, GraphicsStyleType.Projection)
                Return True
            Else
                Return False
            End If

        End If
    End Function

    ''' <summary>
    ''' Blank weights default to 1. The strings are converted implicitly to integers, so non-numeric
    ''' text throws. The cut weight is set only for categories that can be cut. Any call that does
    ''' not throw returns True.
    ''' </summary>
    Public Shared Function assLineWeights(ByRef fdoc As Document, ByRef ii As Category, sProj As String, sCut As String) As Boolean
        If String.IsNullOrWhiteSpace(sProj) Then sProj = 1
        If String.IsNullOrWhiteSpace(sCut) Then sCut = 1
        ii.SetLineWeight(sProj, GraphicsStyleType.Projection)
        If ii.IsCuttable And sCut <> "" Then ii.SetLineWeight(sCut, GraphicsStyleType.Cut)
        assLineWeights = True
    End Function

    ''' <summary>
    ''' The Integer channels are narrowed to bytes for Color, so a value outside 0 to 255, such as
    ''' 300, throws and comes back as False.
    ''' </summary>
    Public Shared Function assRGB(ByRef fdoc As Document, ByRef ii As Category, R As Integer, G As Integer, B As Integer) As Boolean
        Try
            ii.LineColor = New Color(R, G, B)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows a message and returns False when cnt is over max and either aLevel exceeds
    ''' Command.authlevel or authlevel is 10. Example: with authlevel 2, aLevel 3 and max 50, cnt 51
    ''' fails and cnt 50 passes. With aLevel 1 and authlevel 2, any count passes.
    ''' </summary>
    Public Shared Function authCounter(aLevel As Integer, max As Integer, cnt As Integer) As Boolean
        If (aLevel > Command.authlevel Or Command.authlevel = 10) AndAlso cnt > max Then
            MsgBox("You are only authorised to process " & max.ToString & " items. For added functionality please upgrade your license.")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Weights each character by 2 raised to its distance from the right end, so "1011" gives 8 + 0
    ''' + 2 + 1 = 11. Each character is parsed as an Int16 without checking that it is 0 or 1, and a
    ''' non-numeric character throws.
    ''' </summary>
    Public Shared Function BinaryToBase10(ByVal binary As String) As Decimal
        Dim multiplier As Int16
        Dim sliceValue As Int16
        Dim I As Integer = binary.Length
        Dim base10 As Decimal


        For slice = (I - 1) To 0 Step -1
            sliceValue = CType(binary.Substring(slice, 1), Int16)
            multiplier = I - slice - 1
            base10 += CDec(sliceValue * 2 ^ (multiplier))
        Next

        Return base10

    End Function

    ''' <summary>
    ''' Encodes the bitmap as PNG in memory and loads a WPF BitmapImage from those bytes.
    ''' </summary>
    Public Shared Function bitmapToBitmapImage(bitmap As System.Drawing.Bitmap) As System.Windows.Media.Imaging.BitmapImage
        If bitmap Is Nothing Then Return Nothing
        Dim bmpImage As System.Windows.Media.Imaging.BitmapImage
        Dim ms As New IO.MemoryStream()
        bitmap.Save(ms, Drawing.Imaging.ImageFormat.Png)
        bmpImage = New System.Windows.Media.Imaging.BitmapImage()
        bmpImage.BeginInit()
        ' A new stream over the bytes starts at position 0, while ms is left at its end after
        ' Save.
        bmpImage.StreamSource = New IO.MemoryStream(ms.ToArray())
        bmpImage.EndInit()

        Return bmpImage

    End Function

    ''' <summary>
    ''' Returns four lines forming a closed loop, with each corner mapped through the box's
    ''' Transform.
    ''' </summary>
    Public Shared Function boundingboxascurvelist(bb As BoundingBoxXYZ, Optional planpts As Boolean = True) As List(Of Curve)
        If bb Is Nothing Then Return Nothing
        ' A box whose Z extents agree within 1e-8 always takes the plan branch.
        If nearlyequals(bb.Min.Z, bb.Max.Z, 0.00000001) Then planpts = True
        ' The plan loop runs from the min corner to (maxX, minY), then the max corner, then (minX,
        ' maxY), and back, all at local Z 0.
        If planpts Then
            Dim pts(3) As XYZ
            pts(0) = New XYZ(bb.Min.X, bb.Min.Y, 0)
            pts(1) = New XYZ(bb.Max.X, bb.Max.Y, 0)
            pts(2) = New XYZ(bb.Max.X, bb.Min.Y, 0)
            pts(3) = New XYZ(bb.Min.X, bb.Max.Y, 0)

            pts(0) = bb.Transform.OfPoint(pts(0))
            pts(2) = bb.Transform.OfPoint(pts(2))
            pts(1) = bb.Transform.OfPoint(pts(1))
            pts(3) = bb.Transform.OfPoint(pts(3))

            ' Line.CreateBound throws when two corners are too close, so a box with no X or no Y
            ' extent fails here.
            Return New List(Of Curve) From {Line.CreateBound(pts(0), pts(2)), Line.CreateBound(pts(2), pts(1)), Line.CreateBound(pts(1), pts(3)), Line.CreateBound(pts(3), pts(0))}

        Else
            ' This loop runs through the min corner, max X and Y at min Z, the max corner, and min
            ' X and Y at max Z. The result is a rectangle standing on the box's diagonal.
            Dim pts(7) As XYZ
            '                front top left
            pts(0) = New XYZ(bb.Min.X, bb.Min.Y, bb.Min.Z)
            '                front bot right
            pts(1) = New XYZ(bb.Max.X, bb.Max.Y, bb.Max.Z)
            '               front top right
            pts(2) = New XYZ(pts(1).X, pts(1).Y, bb.Min.Z)
            '                front bot left
            pts(3) = New XYZ(pts(0).X, pts(0).Y, bb.Max.Z)
            pts(0) = bb.Transform.OfPoint(pts(0))
            pts(2) = bb.Transform.OfPoint(pts(2))
            pts(1) = bb.Transform.OfPoint(pts(1))
            pts(3) = bb.Transform.OfPoint(pts(3))
            Return New List(Of Curve) From {Line.CreateBound(pts(0), pts(2)), Line.CreateBound(pts(2), pts(1)),
                                            Line.CreateBound(pts(1), pts(3)), Line.CreateBound(pts(3), pts(0))}
        End If

    End Function

    Public Shared Function browseForExcelFile(Optional filename As String = Nothing, Optional folder As String = Nothing,
                                              Optional fileTypeisCSV As Boolean = False,
                                              Optional message As String = "Select file",
                                              Optional overWritePrompt As Boolean = False,
                                              Optional openExistingFile As Boolean = False,
                                              Optional ByRef cancelled As Boolean = False) As String
        ' Command.arSaveTo becomes the folder only when no folder is given and filename carries no
        ' path.
        If folder Is Nothing AndAlso (filename Is Nothing OrElse Not filename.Contains("\")) Then folder = Command.arSaveTo
        If filename IsNot Nothing And Not fileTypeisCSV Then filename = excelFileName(filename)
        If filename Is Nothing Then filename = ""
        Dim nw As String = filename
        Dim nwf As String = folder
        ' A filename that includes a path is split into a name and a folder for the dialog, and
        ' that folder replaces folder as the starting directory.
        If filename.Contains("\") Then
            nw = getFileNameOrPath(filename, False, False)
            nwf = getFileNameOrPath(filename, True, False)
        End If
        If openExistingFile Then
            Dim spath As New OpenFileDialog
            spath.InitialDirectory = nwf
            spath.FileName = nw
            spath.Title = message
            ' The CSV flag still selects the xlsx filter. Otherwise a case-sensitive test for
            ' "xlsx" in the name chooses between the .xlsx and .xls filters.
            If fileTypeisCSV Then
                spath.Filter = ("Excel Files (*.xlsx)|*.xlsx|All files (*.*)|*.*")
            Else
                If nw.Contains("xlsx") Then
                    spath.Filter = ("Excel Files (*.xlsx)|*.xlsx|All files (*.*)|*.*")
                Else
                    spath.Filter = ("Excel Files (*.xls)|*.xls|All files (*.*)|*.*")
                End If
            End If

            If spath.ShowDialog() = DialogResult.OK Then
                ' A confirmed choice becomes the new Command.arSaveTo, ending in a slash, before
                ' getSetSaveToPath(True) is called.
                Command.arSaveTo = addSlashtoFolder(getFileNameOrPath(spath.FileName, True, False))
                getSetSaveToPath(True)
                Return spath.FileName
            Else
                cancelled = True
                ' On cancel, a Nothing folder concatenates as empty, so only the processed
                ' filename comes back.
                Return folder & filename
            End If

        Else

            Dim spath As New SaveFileDialog
            spath.InitialDirectory = nwf
            spath.FileName = nw
            ' OverwritePrompt defaults to False, so an existing file can be chosen without
            ' confirmation unless the caller asks for the prompt.
            spath.OverwritePrompt = overWritePrompt
            spath.Title = message
            If fileTypeisCSV Then
                spath.Filter = ("Excel Files (*.xlsx)|*.xlsx|All files (*.*)|*.*")
            Else
                If nw.Contains("xlsx") Then
                    spath.Filter = ("Excel Files (*.xlsx)|*.xlsx|All files (*.*)|*.*")
                Else
                    spath.Filter = ("Excel Files (*.xls)|*.xls|All files (*.*)|*.*")
                End If
            End If

            If spath.ShowDialog() = DialogResult.OK Then
                Command.arSaveTo = addSlashtoFolder(getFileNameOrPath(spath.FileName, True, False))
                getSetSaveToPath(True)
                Return spath.FileName
            Else
                cancelled = True
                Return folder & filename
            End If
        End If

    End Function

End Class
