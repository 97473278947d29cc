''' <summary>
''' Lays out rectangular items onto pages of a fixed size; each row of vals gives an item's width,
''' height, element id and optional label height. Items run left to right and wrap when the page
''' width would be exceeded, and each run of itemGrouping items is stacked in one column under its
''' first item. Rows are then bundled into groups, each row takes its tallest item's height, and
''' items get Y offsets and page numbers, with breaks before anything that would overflow the page
''' height. Results come back both as the nl list and as a nine-column string table.
''' </summary>
Public Class pageSorter

    Public Shared Function sortToPages(vals(,) As String,
                                       pageWidth As Double,
                                       pageHeight As Double,
                                       xItemGap As Double,
                                       yItemGap As Double,
                                       itemGrouping As Integer,
                                       ByRef nl As List(Of pageSorterClass)) As String(,)

        Dim topedge

        nl = New List(Of pageSorterClass)
        topedge = 0
        For n = 0 To vals.GetUpperBound(0)

            Dim np As New pageSorterClass

            np.Width = CDbl(vals(n, 0))
            np.Height = CDbl(vals(n, 1))

            ' Label height is read only when vals has exactly four columns. topedge keeps the
            ' first non-zero label height and is later subtracted from every Y.
            If vals.GetUpperBound(1) = 3 Then
                np.LabelHeight = CDbl(vals(n,3))
                If topedge = 0 Then
                    topedge = vals(n,3)
                End If
            End If

            If vals.GetUpperBound(1) >= 2 Then
                np.viewId = New Autodesk.Revit.DB.ElementId(CInt(vals(n, 2)))
            End If


            nl.Add(np)
        Next

        Dim lastx = 0.0
        Dim lastRow = 0
        Dim lastColumn = 0
        ' Walks group leaders only; itemGrouping must be at least 1. With 7 items and a grouping
        ' of 2, n runs 0, 2, 4 and 6, and item 6 forms a group of its own.
        For n = 0 To nl.Count - 1 Step itemGrouping
            Dim buf = nl(n)
            ' Only the group leader's width is tested and advanced. On overflow the row index
            ' jumps by itemGrouping, so the stacked rows of earlier blocks stay distinct. With
            ' page width 10, gap 1, grouping 1 and widths 4, 4, 4, the items sit at X 0 and X 5,
            ' and the third wraps to row 1 at X 0. An item wider than the page wraps even when X
            ' is 0.
            If lastx + buf.Width > pageWidth Then
                lastx = 0
                lastColumn = 0
                lastRow = lastRow + itemGrouping
            End If
            buf.X = lastx
            buf.Row = lastRow
            buf.Column = lastColumn
            ' Math.Min stops the last group at the end of the list. Followers take the leader's X
            ' and column, and the next row numbers down.
            For i = 1 To Math.Min(itemGrouping - 1, nl.Count - 1 - n)
                nl(n+i).X = lastx
                nl(n + i).Row = lastRow + i
                nl(n+i).Column = lastColumn
                nl(n+i).AlignWith=n
            Next
            lastx += + buf.Width + xItemGap
            lastColumn += 1

        Next

        'first pass, define the tallest item height of each row
        Dim RowHeightDict As New Collections.Generic.SortedList(Of Integer, Double)
        For Each i In nl
            If RowHeightDict.ContainsKey(i.Row) = False Then
                RowHeightDict.Add(i.Row, i.Height)
            Else
                Dim indexBuf As Integer
                Dim rowBuf As KeyValuePair(Of Integer, Double)
                indexBuf = RowHeightDict.IndexOfKey(i.Row)
                rowBuf = RowHeightDict.ElementAt(indexBuf)
                If rowBuf.Value < i.Height Then
                    RowHeightDict(i.Row) = i.Height
                End If
            End If
        Next
        For Each i In nl
            i.RowHeight = RowHeightDict(i.Row)
        Next

        'assign rows to groups
        nl.Sort(New pageSorterSortByRowColClass)
        ' vals must hold at least one row, because First throws on an empty list.
        Dim rowChecker = nl.First.Row
        Dim rowGroup = 0
        Dim rowCounter = 1

        'So below is where we actually sort out the row groups
        Dim groupHeightBuf As Double = nl.First.RowHeight
        Dim groupHeightDict As New SortedList(Of Integer, Double)
        ' Bundles consecutive distinct rows itemGrouping at a time and sums their heights. With
        ' grouping 2 and row heights 3, 2 and 4, rows 0 and 1 form group 0 with height 5, and row
        ' 2 starts group 1 with height 4.
        For Each i In nl
            If i.Row = rowChecker Then
                i.RowGroup = rowGroup
            Else

                rowChecker = i.Row
                rowCounter = rowCounter + 1
                If rowCounter > itemGrouping Then
                    groupHeightDict.Add(rowGroup, groupHeightBuf)
                    groupHeightBuf = i.RowHeight
                    rowGroup = rowGroup + 1
                    i.RowGroup = rowGroup
                    rowCounter = 1
                Else
                    i.RowGroup = rowGroup
                    groupHeightBuf += i.RowHeight
                End If

            End If
        Next
        ' The last group is never closed inside the loop, so it is added here.
        If groupHeightDict.ContainsKey(rowGroup) = False Then
            groupHeightDict.Add(rowGroup, groupHeightBuf)
        End If

        For Each i In nl
            i.groupRowHeight = groupHeightDict(i.RowGroup)
        Next

        'now define pages
        Dim lastY = 0.0
        Dim lastRowNum = 0
        Dim lastPage = 0
        Dim lastRowheight = 0.0
        Dim lastrowgroup = 0
        Dim grouprowheight As Double = nl.First.groupRowHeight

        For Each nm In nl

            Dim curRow = nm.Row

            If nm.RowGroup <> lastrowgroup Then
                ' When a new group starts, the whole group plus itemGrouping gaps must fit below
                ' the previous row, or the group moves to a new page. With page height 10, gap
                ' 0.5, grouping 2, lastY 3, a previous row height of 2 and a group height of 4,
                ' the total is 10, which is not above 10, so the group stays and starts at Y 5.5.
                If lastY + lastRowheight + nm.groupRowHeight + (itemGrouping * yItemGap) > pageHeight Then
                    lastY = 0
                    lastPage = lastPage + 1
                    lastRowNum = curRow
                    lastrowgroup = nm.RowGroup
                Else

                    lastY = lastY + lastRowheight + yItemGap
                    lastRowNum = curRow
                    lastrowgroup = nm.RowGroup
                End If
            Else
                ' Inside a group each new row is checked alone, so a group's later rows can still
                ' move to the next page.
                If curRow <> lastRowNum Then
                    'This changes row heights by adding the height of the tallest component
                    'resulting in a lot of wasted space, instead of rowheight
                    If lastY + lastRowheight + nm.RowHeight + yItemGap > pageHeight Then
                        lastY = 0.0
                        lastPage = lastPage + 1
                        lastRowNum = curRow
                    Else
                        lastY = lastY + lastRowheight + yItemGap
                        lastRowNum = curRow
                    End If
                End If
            End If

            nm.Y = lastY
            nm.Page = lastPage
            lastRowheight = nm.RowHeight
        Next

        Dim counter = 0
        Dim lastPageNum = 0
        Dim lastPageRow As Integer
        ' Renumbers rows from 0 on each page. Pages rise one at a time, so counting lastPageNum up
        ' by one keeps step; for example, original rows 3 and 4 on page 1 become 0 and 1.
        For Each i In nl
            If i.Page <> lastPageNum Then
                counter = 0
                lastPageNum = lastPageNum + 1
                lastPageRow = i.Row
            ElseIf i.Row <> lastPageRow Then
                counter = counter + 1
                lastPageRow = i.Row
            End If
            i.Row = counter
        Next

        ' Subtracts topedge from every Y; without four columns, topedge stays 0.
        For Each i In nl
            i.Y = i.Y - topedge
        Next

        Dim array(nl.Count - 1, 8) As String
        Dim z = 0
        For Each i In nl
            array(z, 0) = i.Width
            array(z, 1) = i.Height
            array(z, 2) = i.X
            ' Y is negated for output, so later rows get more negative values. With topedge 0.1
            ' and an offset of 0.5, the stored Y is -0.4.
            i.Y = i.Y * -1
            array(z, 3) = i.Y
            array(z, 4) = i.Row
            array(z, 5) = i.Column
            array(z, 6) = i.RowHeight
            array(z, 7) = i.Page
            array(z,8)  = i.viewId.IntegerValue.ToString
            z = z + 1
        Next

        Return array
    End Function

End Class
