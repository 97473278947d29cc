Imports System.Runtime.CompilerServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture

Partial Module ExtensionsModule

    <Extension()>
    Public Function myContains(l As List(Of XYZ), pt As XYZ, Optional tol As Double = 0.001) As Boolean
        For Each X In l
            ' The first point within tol of pt is enough.
            If nearlyequals(X, pt, tol, False, False, -1) Then
                Return True
            End If
        Next
        Return False
    End Function

    <Extension()>
    Public Function myContains(pfel As List(Of ParameterFilterElement), pfe As ParameterFilterElement, Optional ByRef matchedPFE As ParameterFilterElement = Nothing) As Boolean

        For Each pf As ParameterFilterElement In pfel
            ' The match is by Name only. matchedPFE is left unchanged when nothing matches.
            If pfe.Name = pf.Name Then
                matchedPFE = pf
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns true if the view list contains a view by the given name. If using something like
    ''' a controlcombobox, you should search a string list instead
    ''' </summary>
    ''' <param name="vl">the view list</param>
    ''' <param name="name">the string name we want to look for</param>
    ''' <returns></returns>
    <Extension>
    Public Function myContains(vl As List(Of View), name As String, Optional wild As Boolean = False) As Boolean
        If vl Is Nothing OrElse vl.Count = 0 Then
            Return False
        End If
        If String.IsNullOrWhiteSpace(name) Then
            Return False
        End If

        If wild = False Then
            For Each test In vl
                If test.Name = name Then Return True
            Next
            Return False
        Else
            For Each test In vl
                ' This is a case-sensitive substring match on the view name.
                If test.Name.Contains(name) Then Return True
            Next
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns true if the list contains an ID with the same integer value
    ''' </summary>
    ''' <param name="idl"></param>
    ''' <param name="eid"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function myContainsElementID(idl As IList(Of ElementId),
                                        eid As ElementId) As Boolean

        If idl Is Nothing Then Return False

        For Each foundeid In idl
            ' Ids are compared by IntegerValue, so separate ElementId objects for the same element
            ' match.
            If foundeid.IntegerValue = eid.IntegerValue Then Return True
        Next

        Return False

    End Function

    <Extension()>
    Public Function myContainsKey(sl As SortedList(Of ElementId, List(Of FamilyInstance)),
                                  eid As ElementId) As Boolean
        ' This is a linear scan over the keys by IntegerValue rather than a keyed lookup.
        For Each foundid In sl.Keys
            If foundid.IntegerValue = eid.IntegerValue Then Return True
        Next
        Return False
    End Function
    <Extension()>
    Public Function myContainsQuotes(value As String) As Boolean
        If String.IsNullOrWhiteSpace(value) Then Return False
        If value.Contains(ControlChars.Quote) Then Return True
        If value.Contains("'") Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Does the list of shared parameters contain (at least one) reference to the one passed in?
    ''' Checks by GUID only. Pars do not have to be global parameters. Just duck typing ElementIDs 
    ''' from definitions for FamilyParameters and Parameters.
    ''' </summary>
    ''' <param name="fpl"></param>
    ''' <param name="fp"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function myContainsSharedPar(fpl As List(Of Parameter), fp As Parameter) As Boolean

        ' A non-shared parameter never matches, even when a shared one has the same name.
        If fp.IsShared = False Then Return False

        For Each foundp As Parameter In fpl
            If foundp.IsShared Then
                If fp.GUID.ToString = foundp.GUID.ToString Then Return True
            End If
        Next

        Return False
    End Function
    <Extension()>
    Public Function myContainsSharedPar(fpl As List(Of FamilyParameter), fp As FamilyParameter) As Boolean

        If fp.IsShared = False Then Return False

        For Each foundp As FamilyParameter In fpl
            If foundp.IsShared Then
                If fp.GUID.ToString = foundp.GUID.ToString Then Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Is the string val contained in the range of values? Will return true if
    ''' any item in than range is within the string val, so [home, apple] will return true
    ''' in checking 'home phone'. Use [Home, Phone] to avoid
    ''' </summary>
    ''' <param name="val"></param>
    ''' <param name="values"></param>
    ''' <param name="exact">Compare case-sensitively</param>
    ''' <returns></returns>
    <Extension()>
    Public Function myContainsValue(val As String, values() As String, Optional exact As Boolean = False) As Boolean
        If values Is Nothing Then Return False
        If exact = False Then
            For Each str As String In values
                ' An empty entry in values is contained in every string, so it always returns
                ' True. val must not be Nothing.
                If val.ToLower.Contains(str.ToLower) Then
                    Return True
                End If
            Next
        Else
            For Each str As String In values
                If val.Contains(str) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    <Extension()>
    Public Function myContainsValue(val As String, lookfor As String, Optional splitChar As String = "{") As Boolean
        If String.IsNullOrWhiteSpace(lookfor) Then Return False
        Dim values() As String = lookfor.Split(splitChar)
        For Each str As String In values
            ' Both val and each piece of lookfor are lower-cased before matching. An empty piece,
            ' from a leading, trailing or doubled separator such as "a{{b", is contained in every
            ' string and makes this return True.
            If val.ToLower.Contains(str.ToLower) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the multiplier of how many times this string value occurs in the value
    ''' </summary>
    ''' <param name="val"></param>
    ''' <param name="lookfor"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function myContainsMultipleValues(val As String, lookfor As String) As Integer
        If String.IsNullOrWhiteSpace(lookfor) Then Return 0
        If val.Contains(lookfor) = False Then Return 0
        Dim totlen As Integer = val.Length
        Dim sublen As Integer = lookfor.Length
        Dim newlen As Integer = val.Replace(lookfor, "").Length

        Dim dif As Integer = totlen - newlen

        ' Replace removes non-overlapping occurrences, so dif is always an exact multiple of
        ' sublen and the division has no remainder. For example, "a-b-c" with "-" gives (5 - 3) /
        ' 1 = 2, and "aaa" with "aa" gives (3 - 1) / 2 = 1.
        Return dif / sublen

    End Function

    <Extension()>
    Public Function myContainsWorkset(wsl As List(Of Workset), wsName As String) As Boolean
        If wsl Is Nothing Then Return False

        For Each ws As Workset In wsl
            If ws.Name = wsName Then Return True
        Next

        Return False

    End Function


    <Extension()>
    Public Function myContainsXYPt(ptsA As List(Of XYZ),
                                    pt As XYZ,
                                    eps As Double) As XYZ

        For Each xyz As XYZ In ptsA
            ' Z is ignored. The stored point is returned rather than True, so callers get the
            ' existing instance.
            If nearlyequals(xyz.X, pt.X, eps) = True And nearlyequals(xyz.Y, pt.Y, eps) = True Then
                Return xyz
            End If
        Next
        Return Nothing
    End Function

    <Extension()>
    Public Function mydecodebrackets(value As String)
        If String.IsNullOrWhiteSpace(value) Then Return value
        ' For example, "a{b}c{d}" becomes "a,b", a line break, "c,d", and a final line break.
        Return value.Replace("{", ",").Replace("}", vbCrLf)
    End Function

    <Extension>
    Public Function myDesignOptionName(ele As Element) As String
        If ele Is Nothing Then Return Nothing
        ' Nothing means no element was passed, and "" means the element has no design option.
        If ele.DesignOption Is Nothing Then Return ""
        Return ele.DesignOption.Name
    End Function

    ''' <summary>
    ''' Are these two curves equal in terms of vector and length?
    ''' </summary>
    ''' <param name="c1"></param>
    ''' <param name="c2"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function myEquals(c1 As Curve, c2 As Curve, Optional ByRef retReverseMatch As Boolean = False) As Boolean
        If c1 Is Nothing Or c2 Is Nothing Then Return False
        ' Length uses a much tighter tolerance than the 0.001 used for endpoints. Only length,
        ' runtime type and endpoints are compared.
        If nearlyequals(c1.Length, c2.Length, 0.00000001) = False Then
            Return False
        End If
        'A arc is a line is a bound curve is a curve!
        If c1.GetType.ToString.Equals(c2.GetType.ToString) = False Then Return False
        Dim c1p1 As XYZ = c1.GetEndPoint(0)
        Dim c1p2 As XYZ = c1.GetEndPoint(1)
        Dim c2p1 As XYZ = c2.GetEndPoint(0)
        Dim c2p2 As XYZ = c2.GetEndPoint(1)
        ' The same direction is tried first, then the reversed one. retReverseMatch tells the
        ' caller which of the two matched.
        If nearlyequals(c1p1, c2p1, 0.001, False, False, -1) And nearlyequals(c1p2, c2p2, 0.001, False, False, -1) Then
            retReverseMatch = False
            Return True
        ElseIf nearlyequals(c1p1, c2p2, 0.001, False, False, -1) And nearlyequals(c1p2, c2p1, 0.001, False, False, -1) Then
            retReverseMatch = True
            Return True
        End If

        Return False
    End Function

    <Extension()>
    Public Function myEquals(doc1 As Document, doc2 As Document) As Boolean
        If doc1 Is Nothing Or doc2 Is Nothing Then Return False
        ' A closed or deleted document is not a valid object, and reading its PathName would
        ' throw. Otherwise, documents are equal when their PathName strings match.
        If doc1.IsValidObject = False Or doc2.IsValidObject = False Then Return False
        Return doc1.PathName = doc2.PathName
    End Function

    <Extension()>
    Public Function myEquals(v1(,) As String, v2(,) As String,
                             Optional ignoreCols As List(Of Integer) = Nothing,
                             Optional ByRef retVal As String = "") As Boolean
        If v1 Is Nothing And v2 Is Nothing Then Return True
        If v1 Is Nothing And v2 IsNot Nothing Then Return False
        If v1 IsNot Nothing And v2 Is Nothing Then Return False

        ' Both dimensions must match before indexing, or v2(row, col) could fall outside its
        ' bounds.
        If v1.GetUpperBound(0) <> v2.GetUpperBound(0) Then Return False
        If v1.GetUpperBound(1) <> v2.GetUpperBound(1) Then Return False
        Dim retBool As Boolean = True

        ' Indices in ignoreCols that are outside the column range are never used.
        If ignoreCols IsNot Nothing Then
            Dim useCols As New List(Of Integer)
            For i As Integer = 0 To v1.GetUpperBound(1)
                If ignoreCols.Contains(i) = False Then
                    useCols.Add(i)
                End If
            Next
            For row As Integer = 0 To v1.GetUpperBound(0)
                For Each col As Integer In useCols
                    ' In VB, <> treats Nothing and "" as equal strings, so that pair is not
                    ' reported as a mismatch.
                    If v1(row, col) <> v2(row, col) Then

                        If col <> 2 Then
                            ' Each mismatch is written as a CSV line: the header from row 0 of
                            ' that column, the description from column 2 of that row, then both
                            ' values. This assumes row 0 holds headers and column 2 holds
                            ' descriptions. Row 0 itself is compared too.
                            retVal &= v1(0, col) & "," & v1(row, 2) & "," & v1(row, col) & "," & v2(row, col) & vbCrLf
                        Else
                            retVal &= "Descriptions do not match,," & v1(row, col) & "," & v2(row, col) & vbCrLf
                        End If

                        retBool = False
                    End If
                Next

            Next
        Else
            For i As Integer = 0 To v1.GetUpperBound(0)
                For j As Integer = 0 To v1.GetUpperBound(1)
                    If v1(i, j) <> v2(i, j) Then

                        If j <> 2 Then
                            retVal &= v1(0, j) & "," & v1(i, 2) & "," & v1(i, j) & "," & v2(i, j) & vbCrLf
                        Else
                            retVal &= "Descriptions do not match,," & v1(i, j) & "," & v2(i, j) & vbCrLf
                        End If

                        retBool = False
                    End If
                Next
            Next
        End If

        Return retBool

    End Function

    <Extension>
    Public Function myEquals(val() As String, toarr() As String) As Boolean
        If val Is Nothing And toarr Is Nothing Then Return True
        If val Is Nothing Then Return False
        If toarr Is Nothing Then Return False
        If val.Count <> toarr.Count Then Return False
        For i As Integer = 0 To val.Count - 1
            ' Nothing and "" compare as equal here.
            If val(i) <> toarr(i) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' This is not a full list equality test compare, just a logic check 
    ''' </summary>
    ''' <param name="idl1"></param>
    ''' <param name="idl2"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function myEqualsElementIDList(idl1 As List(Of ElementId), idl2 As List(Of ElementId)) As Boolean
        ' Counts are compared and then each id is looked up, but multiplicity is not checked. For
        ' example, [1,1,2] and [1,2,2] compare as equal.
        If idl1.Count <> idl2.Count Then Return False
        For Each foundVal In idl1
            If myContainsElementID(idl2, foundVal) = False Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' This will test for an intersection in 3 Dimensions
    ''' </summary>
    ''' <param name="f"></param>
    ''' <param name="testLine"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function myExistsonLine(f As Face, testLine As Line, Optional t As Transform = Nothing) As Boolean
        If f Is Nothing Or testLine Is Nothing Then Return False

        ' Verticality is judged from the normal at the single parameter point (0.5, 0.5). A
        ' failure shows a message box as well as returning False.
        If nearlyequals(f.ComputeNormal(New UV(0.5, 0.5)).Z, 0, 0.00000001) = False Then
            MsgBox("Face not vertical. Unable to compute horizontal line")
            Return False
        End If

        If t IsNot Nothing Then
            ' t maps the face's coordinates into those of testLine. The inverse brings the line
            ' into the face's space before intersecting.
            testLine = testLine.CreateTransformed(t.Inverse)
        End If

        ' The face is cut at the height of the line's start point only, so testLine is expected to
        ' be horizontal.
        Dim zLevel As Double = testLine.GetEndPoint(0).Z
        Dim vertLine As Curve = myVerticalFaceAsLine(f, zLevel, False, 0.01)

        If vertLine Is Nothing Then Return False

        Dim result As SetComparisonResult = vertLine.Intersect(testLine)

        ' Only Overlap and Equal count as lying on the line. Subset, Superset and Disjoint results
        ' return False.
        If result = SetComparisonResult.Overlap Or
            result = SetComparisonResult.Equal Then
            Return True
        End If

        Return False

    End Function
    <Extension()>
    Public Function myExtractParfromMerge(ByVal str As String) As String
        ' IndexOf(" ", 1) finds the first space at index 1 or later, and + 2 skips that space and
        ' one more character. For example, "F =Par rest" becomes "Par rest" and returns "Par". "F
        ' =""A B"" x" returns "A B". An unquoted name with no following space makes Substring
        ' throw.
        str = str.Substring(str.IndexOf(" ", 1) + 2)
        ' remove all up to Par............
        If str(0) = Chr(34) Then
            ' if first char is Quote....
            Return str.Substring(1, str.IndexOf(""""c, 2) - 1)
            ' return everything up to the next quote....
        Else
            Return str.Substring(0, str.IndexOf(" "))
        End If
    End Function
    <Extension()>
    Public Function myFaceMaterial(fac As Face, ownerelement As Element, Optional ByRef mat As Material = Nothing) As ElementId
        Dim myDoc As Document = ownerelement.Document
        ' A painted material takes precedence over the face's own material.
        If myDoc.IsPainted(ownerelement.Id, fac) Then
            mat = CType(myDoc.GetElement(myDoc.GetPaintedMaterial(ownerelement.Id, fac)), Material)

            Return myDoc.GetPaintedMaterial(ownerelement.Id, fac)
        Else
            mat = CType(myDoc.GetElement(fac.MaterialElementId), Material)
            Return fac.MaterialElementId
        End If
    End Function

    ''' <summary>
    ''' Always use your own document or pass in if this is a get from the backgound thread!
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function myGetElement(value As ElementId, Optional doc As Document = Nothing) As Element
        If value Is Nothing Then Return Nothing
        ' Without doc, the id is resolved against MYactiveDoc.doc. An id from any other document
        ' then resolves against the wrong one.
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Return doc.GetElement(value)
    End Function

    <Extension()>
    Public Function myGetElementIdsInSchedule _
        (ByVal viewSchedule As ViewSchedule) As IEnumerable(Of ElementId)
        ' for schedules with itemised rows
        Dim doc = viewSchedule.Document

        Dim ids = _
        New FilteredElementCollector(doc, viewSchedule.Id) _
        .WhereElementIsNotElementType() _
          .ToElementIds

        Return ids
    End Function

    <Extension()>
    Public Function mygetExtremeRefs(d As Dimension) As List(Of Reference)
        If d Is Nothing Then Return Nothing
        ' For a multi-segment dimension, these are the outermost references. With a single
        ' reference, both entries are the same reference. An empty array throws.
        Return New List(Of Reference) From {d.References(0), d.References(d.References.Size - 1)}
    End Function
    <Extension()>
    Public Function myGetFile(files() As IO.FileInfo, name As String) As IO.FileInfo
        ' Only the file name is compared, ignoring case and directory. The first match is
        ' returned.
        name = name.ToLower
        For Each fi As IO.FileInfo In files
            If fi.Name.ToLower = name Then
                Return fi
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Return a list of elements, or the first item in a list of elements
    ''' </summary>
    ''' <param name="builtInCat"></param>
    ''' <param name="iTypes"></param>
    ''' <param name="first"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function myGetItems(builtInCat As BuiltInCategory, Optional iTypes As collectorsAR.itemTypes = collectorsAR.itemTypes.Both, Optional first As Boolean = False) As Object
        If first = False Then
            Return collectorsAR.collectionOfBuiltInCategory(builtInCat, iTypes, Nothing)
        Else
            Return collectorsAR.collectionOfBuiltInCategory(builtInCat, iTypes, Nothing).First
        End If
    End Function
    <Extension()>
    Public Function myGetMaxXYZ(pl As List(Of XYZ)) As XYZ
        ' An empty or Nothing list returns the origin, which cannot be told apart from a real
        ' result at (0,0,0).
        If pl Is Nothing OrElse pl.Count = 0 Then Return New XYZ
        Dim x As Double = pl(0).X
        Dim y As Double = pl(0).Y
        Dim z As Double = pl(0).Z
        For i As Integer = 1 To pl.Count - 1
            x = Math.Max(x, pl(i).X)
            y = Math.Max(y, pl(i).Y)
            z = Math.Max(z, pl(i).Z)
        Next
        Return New XYZ(x, y, z)
    End Function

    <Extension()>
    Public Function myGetMidPt(pl As List(Of XYZ)) As XYZ
        If pl Is Nothing OrElse pl.Count = 0 Then Return New XYZ
        Dim x As Double = pl(0).X
        Dim y As Double = pl(0).Y
        Dim z As Double = pl(0).Z
        Dim x2 As Double = pl(0).X
        Dim y2 As Double = pl(0).Y
        Dim z2 As Double = pl(0).Z

        For i As Integer = 1 To pl.Count - 1
            x = Math.Max(x, pl(i).X)
            y = Math.Max(y, pl(i).Y)
            z = Math.Max(z, pl(i).Z)
            x2 = Math.Min(x2, pl(i).X)
            y2 = Math.Min(y2, pl(i).Y)
            z2 = Math.Min(z2, pl(i).Z)
        Next
        Dim maxpt As New XYZ(x, y, z)
        Dim minpt As New XYZ(x2, y2, z2)
        ' This is the centre of the bounding box, not the average of the points. For example, X
        ' values 0, 1 and 10 give 5, not 3.67.
        Return XYZMath.Midpoint(maxpt, minpt)
    End Function


    <Extension()>
    Public Function myGetMinXYZ(pl As List(Of XYZ)) As XYZ
        If pl Is Nothing OrElse pl.Count = 0 Then Return New XYZ
        Dim x As Double = pl(0).X
        Dim y As Double = pl(0).Y
        Dim z As Double = pl(0).Z
        For i As Integer = 1 To pl.Count - 1
            x = Math.Min(x, pl(i).X)
            y = Math.Min(y, pl(i).Y)
            z = Math.Min(z, pl(i).Z)
        Next
        Return New XYZ(x, y, z)
    End Function

    ''' <summary>
    ''' Just for clarifying purposes!
    ''' </summary>
    ''' <param name="fullpath"></param>
    ''' <param name="trimSuffix"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function myGetPathlessFileName(fullpath As String, Optional trimSuffix As Boolean = False) As String
        Return Utils.getFileNameOrPath(fullpath, False, trimSuffix)
    End Function
    <Extension()>
    Public Function myGetRevitType(e As Element) As String
        Dim str As String = e.GetType.ToString
        ' The namespace is stripped, so for example "Autodesk.Revit.DB.Wall" becomes "Wall".
        Return str.Substring(str.LastIndexOf(".") + 1)
    End Function

    ''' <summary>
    ''' Returns, if verifiable, the room given RoomType. Will attempt to search either 
    ''' via BIP getter, location
    ''' </summary>
    ''' <param name="roomType"></param>
    ''' <param name="anyRoomType">After failing to find the specified room, does not check other 
    ''' options for a room. If anyRoomType is true, and the specified roomType is not valid, then
    ''' this will recheck all types of room regardless.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()> _
    Public Function myGetRoom(fi As FamilyInstance, roomType As roomType,
                              Optional anyRoomType As Boolean = False,
                              Optional includeDoorsWins As Boolean = True) As Architecture.Room

        ' ToRoom/FromRoom may return nothing.
        ' If either are set, return the From/ToRoom
        ' If not, find the room by location.
        ' Check the location, otherwise (if specified) return as anyRoomType

        If fi Is Nothing Then Return Nothing
        If fi.ViewSpecific Then Return Nothing

        If includeDoorsWins = False Then
            Select Case fi.Category.Id.IntegerValue
                ' Category ids are compared directly with BuiltInCategory values, since a built-in
                ' category's Id integer equals its enum value.
                Case BuiltInCategory.OST_Doors, BuiltInCategory.OST_CurtainWallMullions, BuiltInCategory.OST_Windows, BuiltInCategory.OST_CurtainWallPanels
                    Return Nothing
            End Select
        End If

        Dim roomtest As Architecture.Room = Nothing

        ' If reading Room throws, Nothing is returned for every roomType, including when
        ' anyRoomType is set.
        Try
            roomtest = fi.Room
        Catch ex As Exception
            Return Nothing
        End Try

        Dim ph As Phase = myPhase(fi, Nothing, False)
        Dim ro As Architecture.Room = Nothing

        Select Case roomType
            Case roomType.Room
                ' The unphased property is tried first, then the room in the element's own phase,
                ' and last a lookup at the bounding-box centre.
                If fi.Room IsNot Nothing Then Return fi.Room
                If ph IsNot Nothing Then
                    If fi.Room(ph) IsNot Nothing Then
                        Return fi.Room(ph)
                    End If
                End If
                Dim pt As XYZ = XYZMath.FindMidPoint(fi.BoundingBox(Nothing))
                If pt Is Nothing Then
                    Return Nothing
                End If
                ro = fi.Document.GetRoomAtPoint(pt)
                If ro Is Nothing Then
                    ' The lookup without a phase found nothing, so it is retried in the element's
                    ' phase.
                    ro = fi.Document.GetRoomAtPoint(pt, ph)
                End If
                Return ro
            Case roomType.FromRoom
                If fi.FromRoom IsNot Nothing Then Return fi.FromRoom
                If fi.FromRoom(ph) IsNot Nothing Then Return fi.FromRoom(ph)
            Case roomType.ToRoom
                If fi.ToRoom IsNot Nothing Then Return fi.ToRoom
                If fi.ToRoom(ph) IsNot Nothing Then Return fi.ToRoom(ph)
        End Select

        ' ro is always Nothing here, because the Room case returns on every path. Only FromRoom
        ' and ToRoom misses reach this fallback.
        If ro Is Nothing Then
            If anyRoomType = True Then
                If fi.Room IsNot Nothing Then Return fi.Room
                If fi.FromRoom IsNot Nothing Then Return fi.FromRoom
                If fi.FromRoom(ph) IsNot Nothing Then Return fi.FromRoom(ph)
                If fi.ToRoom IsNot Nothing Then Return fi.ToRoom
                If fi.ToRoom(ph) IsNot Nothing Then Return fi.ToRoom(ph)
            End If
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Returns the first instance of a row that containst this value for the given column. 
    ''' If column is not specified, finds the first instance of a row with the value. 
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="findStr"></param>
    ''' <returns></returns>
    <Extension>
    Public Function myGetRowIndexOfValue(s(,) As String, findStr As String, Optional column As Integer = -1, Optional ByRef refcol As Integer = -1) As Integer

        For row As Integer = 0 To s.GetUpperBound(0)
            If column = -1 Then
                For col As Integer = 0 To s.GetUpperBound(1)
                    ' Cells must not be Nothing, because Equals is called on the cell. The search
                    ' runs row by row, and the first match wins.
                    If s(row, col).Equals(findStr) Then
                        refcol = col
                        Return row
                    End If
                Next
            Else
                If s(row, column).Equals(findStr) Then
                    refcol = column
                    Return row
                End If
            End If
        Next
        ' refcol is set only on a match and is left unchanged when -1 is returned.
        Return -1

    End Function

End Module
