' Shared helpers that move Revit data into text and Windows Forms list views and back, load a
' family into the active document, and do small geometry and view tasks. Parameter and printer
' details are flattened into delimited strings. The ListViewStuffer variants split such strings,
' or read a 2-D array, into rows and columns, and the ListViewto* functions read a list view back
' out as text or an array. The family loader checks the document first, then the disk, and reports
' through the ByRef logStr, whose entries end with "}". Several helpers fall back to
' MYactiveDoc.doc or setActiveView when no document or view is passed, and the drawing helpers
' open their own transaction only when none is already running.
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.IO
Imports Autodesk.Revit.Attributes

Partial Public Class Utils

    ''' <summary>
    ''' Add all parameters of element to string
    ''' </summary>
    Public Shared Function ListParsPublic(paras As ParameterSet) As String
        ' Builds one line per parameter in the form name:value, each piece passed through myWrap
        ' with a double quote, then hands the whole text to sortList with newline as the row
        ' separator and ':' as the key separator.
        Dim val As String = ""
        Dim value As String
        Dim vbcrlf As String = vbNewLine
        For Each p As Parameter In paras
            Dim name = myWrap(getHoriVertParName(p), """", False, False)
            Dim vt As StorageType = p.StorageType
            Select Case vt
                Case StorageType.Double
                    ' The display-formatted value comes first; the raw AsDouble text is used only
                    ' if the wrapped result comes back as Nothing.
                    value = myWrap(p.AsValueString, """", False, False)
                    If value Is Nothing Then value = myWrap(p.AsDouble.ToString, """", False, False)
                Case StorageType.Integer
                    value = myWrap(p.AsInteger.ToString, """", False, False)
                Case StorageType.String
                    value = myWrap(p.AsString, """", False, False)
                Case StorageType.ElementId
                    Dim eid As ElementId = p.AsElementId
                    ' Starts as an empty wrapped value, so negative ids and elements that cannot
                    ' be read both end up empty; only ids of zero or more are looked up, and the
                    ' element's Name is used.
                    value = myWrap("", """", False, False)
                    If eid.IntegerValue >= 0 Then
                        Dim idparameter As Element
                        Try
                            idparameter = MYactiveDoc.doc.GetElement([eid])
                            value = myWrap(idparameter.Name, """", False, False)
                        Catch ex As Exception
                            value = myWrap("", """", False, False)
                        End Try
                    End If
                Case Else
                    ' Storage types other than the four handled ones, such as None, are listed
                    ' with a placeholder text rather than skipped.
                    value = myWrap("Unexposed parameter", """", False, False)

            End Select
            val = val & name & ":" & value & vbcrlf
        Next
        Return sortList(val, vbNewLine, False, ":")
    End Function

    Public Shared Function listPrintPars(Pmt As PrintManager) As String
        ' Writes a header line with the printer name, the current and in-session paper size names
        ' and the paper size count, then every available paper size name followed by ", ". Any
        ' exception stops the build and returns the text collected so far, still ending with a
        ' newline.
        Dim s As String = ""
        Try
            s &= Pmt.PrinterName & " - Current: "
            s &= Pmt.PrintSetup.CurrentPrintSetting.PrintParameters.PaperSize.Name
            s &= ", In-Session: " & Pmt.PrintSetup.InSession.PrintParameters.PaperSize.Name & " : " & Pmt.PaperSizes.Size & vbNewLine
            For Each psize As PaperSize In Pmt.PaperSizes
                s &= psize.Name & ", "
            Next
        Catch ex As Exception
        End Try

        Return s & vbNewLine
    End Function


    Public Shared Function ListViewStuffer(impList As String, ByRef lView As System.Windows.Forms.ListView, Optional NoClear As Boolean = False,
                                    Optional sep1 As String = vbNewLine, Optional sep2 As String = ",", Optional fit As Boolean = False) As Boolean


        Dim totalcolwidth As Integer
        ' Returns False only for a Nothing input; every other case returns True, even if rows were
        ' skipped.
        If impList Is Nothing Then Return False

        ' Rows are split on the whole sep1 string with empty entries kept, so row positions match
        ' the input.
        Dim lines() As String = impList.Split(New String() {sep1}, StringSplitOptions.None)

        ' With NoClear set, new rows are appended after the existing items; columns are never
        ' removed in either case.
        If NoClear = False Then lView.Items.Clear()

        If lines IsNot Nothing Then
            ' Stops one short of the last split element, so text after the final sep1 is not
            ' added; input that ends with sep1 therefore loses nothing.
            For j As Integer = 0 To (UBound(lines)) - 1
                ' A row that throws is skipped silently and the loop carries on.
                Try
                    ' Fields come from the VB Split on sep2: the first becomes the item text with
                    ' image index 0 and the rest become subitems, e.g. "Wall,Basic,200" gives item
                    ' "Wall" with subitems "Basic" and "200".
                    Dim s As Object = Split(lines(j), sep2)
                    Dim temp As New ListViewItem(s(0).ToString, 0)
                    Dim colsNeeded As Integer = UBound(s) + 1
                    ' Untitled columns are added until the widest row so far fits, so a later,
                    ' longer row widens the view.
                    While colsNeeded > lView.Columns.Count
                        lView.Columns.Add("")
                    End While

                    For i = 1 To UBound(s)
                        temp.SubItems.Add(s(i).ToString)
                    Next
                    lView.Items.AddRange(New ListViewItem() {temp})
                Catch ex As Exception
                End Try
            Next
        End If
        If fit Then
            ' Each column is sized to its content, then the list view is made 50 pixels and its
            ' form 100 pixels wider than the summed widths; e.g. columns of 80, 120 and 60 give
            ' 260, a list view of 310 and a form of 360.
            For j As Integer = 0 To lView.Columns.Count - 1
                lView.Columns(j).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

            Next
            totalcolwidth = 0
            For k As Integer = 0 To lView.Columns.Count - 1
                totalcolwidth += lView.Columns(k).Width
            Next
            lView.Width = totalcolwidth + 50
            ' Requires the list view to already sit on a form, since the form width is set through
            ' FindForm.
            lView.FindForm.Width = totalcolwidth + 100
        End If
        Return True
    End Function

    Public Shared Function ListViewStuffer(impList As String(,), ByRef lView As System.Windows.Forms.ListView, Optional NoClear As Boolean = False, Optional fit As Boolean = False) As Boolean


        Dim totalcolwidth As Integer
        If impList Is Nothing Then Return False

        ' GetUpperBound(0) is the last row index and the loop includes it, so unlike the string
        ' overload every row is added.
        Dim rows As Integer = impList.GetUpperBound(0)


        If NoClear = False Then lView.Items.Clear()

        For j As Integer = 0 To rows
            Try

                Dim temp As New ListViewItem(impList(j, 0), 0)
                ' The column count comes from the array's second dimension, so every row gets the
                ' same number of subitems; a 3-by-4 array gives four columns, with an item text
                ' and three subitems per row.
                Dim colsNeeded As Integer = impList.GetUpperBound(1) + 1
                While colsNeeded > lView.Columns.Count
                    lView.Columns.Add("")
                End While
                For i = 1 To impList.GetUpperBound(1)
                    temp.SubItems.Add(impList(j, i))
                Next
                lView.Items.AddRange(New ListViewItem() {temp})
            Catch ex As Exception
            End Try
        Next

        If fit Then
            For j As Integer = 0 To lView.Columns.Count - 1
                lView.Columns(j).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

            Next
            totalcolwidth = 0
            For k As Integer = 0 To lView.Columns.Count - 1
                totalcolwidth += lView.Columns(k).Width
            Next
            lView.Width = totalcolwidth + 50
            lView.FindForm.Width = totalcolwidth + 100
        End If
        Return True
    End Function

    Public Shared Function ListViewStufferWithIcon(impList As String, ByRef lView As ListView, Optional NoClear As Boolean = False,
                                    Optional sep1 As String = vbNewLine, Optional sep2 As String = ",",
                                    Optional fit As Boolean = False, Optional ByRef ilist As ImageList = Nothing, Optional iSize As Integer = 64, Optional ipathCol As Integer = 0) As Boolean


        ' Follows the same row, column and sizing rules as the string ListViewStuffer, adding
        ' field clean-up and one preview image per row.
        Dim totalcolwidth As Integer
        If impList Is Nothing Then Return False

        Dim lines() As String = impList.Split(New String() {sep1}, StringSplitOptions.None)

        If NoClear = False Then lView.Items.Clear()

        If lines IsNot Nothing Then
            For j As Integer = 0 To (UBound(lines)) - 1
                Try
                    Dim s As String() = Split(lines(j), sep2)
                    For i = 0 To s.GetUpperBound(0)
                        ' Each field is trimmed and passed through stripQuote before use, so the
                        ' path read from ipathCol is the cleaned text.
                        s(i) = stripQuote(s(i).Trim)
                    Next
                    Dim temp As New ListViewItem(s(0).ToString, 0)
                    Dim colsNeeded As Integer = UBound(s) + 1
                    While colsNeeded > lView.Columns.Count
                        lView.Columns.Add("")
                    End While

                    For i = 1 To UBound(s)
                        temp.SubItems.Add(s(i).ToString)
                    Next

                    If ilist IsNot Nothing Then
                        ' ImageIndex is set to the current image count before the image is added,
                        ' so it points at the image about to be appended; e.g. with 5 images
                        ' already present, the row gets index 5 and its preview becomes image 5.
                        Dim icount As Integer = ilist.Images.Count
                        temp.ImageIndex = icount
                        ' The preview is built from the field at ipathCol at size iSize; if that
                        ' call throws, the row is dropped, because the item is added only
                        ' afterwards.
                        ilist.Images.Add(getFilePreviewIconAsBitMap(s(ipathCol), iSize))
                    End If
                    lView.Items.AddRange(New ListViewItem() {temp})
                Catch ex As Exception
                End Try
            Next
        End If
        If fit Then
            For j As Integer = 0 To lView.Columns.Count - 1
                lView.Columns(j).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

            Next
            totalcolwidth = 0
            For k As Integer = 0 To lView.Columns.Count - 1
                totalcolwidth += lView.Columns(k).Width
            Next
            lView.Width = totalcolwidth + 50
            lView.FindForm.Width = totalcolwidth + 100
        End If

    End Function

    Public Shared Function ListViewtoString(ByRef lView As ListView, Optional wrapStr As Boolean = True, Optional rowSpitChar As String = vbNewLine, Optional fieldSplitChar As String = ",") As String
        Dim rowCount As Long = lView.Items.Count

        'Exit if no data
        If rowCount = 0 Then Return ""

        Dim colCount = lView.Items(0).SubItems.Count

        Dim row As String = ""
        Dim retStr As String
        ' Each item contributes its subitems in order, subitem 0 being the item text, joined by
        ' fieldSplitChar with no separator after the last field, and every row, the last included,
        ' ends with rowSpitChar; e.g. items a|1 and b|2 with wrapping off give "a,1", newline,
        ' "b,2", newline.
        For i As Integer = 0 To rowCount - 1
            row = ""
            Dim temp As String = ""
            For j = 0 To lView.Items(i).SubItems.Count - 1
                temp = lView.Items(i).SubItems(j).Text
                If wrapStr Then
                    ' With wrapStr set, each field is passed through wrap with ',' before the
                    ' separator is appended.
                    temp = wrap(temp, False, False, ",")
                End If
                If j <> lView.Items(i).SubItems.Count - 1 Then temp &= fieldSplitChar
                row &= temp

            Next
            retStr &= row & rowSpitChar
        Next
        Return retStr
    End Function
    Public Shared Function ListViewtoStringArray(ByRef lView As ListView) As String(,)
        Dim rowCount As Long = lView.Items.Count

        'Exit if no data
        If rowCount = 0 Then Return Nothing

        ' The array width is taken from the first item only, so subitems beyond that count on
        ' later items are dropped.
        Dim colCount = lView.Items(0).SubItems.Count

        ' VB array bounds are inclusive, so each bound is the item or column count less one;
        ' cells with no matching subitem are caught below and left as an empty string.
        Dim retStr(rowCount - 1, colCount - 1) As String
        For i As Integer = 0 To rowCount - 1
            For j = 0 To colCount - 1

                Try
                    retStr(i, j) = lView.Items(i).SubItems(j).Text
                Catch ex As Exception
                    retStr(i, j) = ""
                End Try



            Next
        Next
        Return retStr
    End Function
    Public Shared Function ListViewtoStringSingle(ByRef lView As ListView) As String
        Dim rowCount As Long = lView.Items.Count

        ' Each item's trimmed text is followed by a comma, the last included, so items a and b
        ' give "a,b," and an empty view gives "".
        Dim retStr As String = ""
        For i As Integer = 0 To rowCount - 1
            retStr &= lView.Items(i).Text.Trim & ","
        Next
        Return retStr
    End Function
    ''' <summary>
    ''' Finds a family in the active document or loads it from disk, returning the Family and
    ''' setting refSymbol to a chosen type. With findFileOnly, only the file path is resolved into
    ''' foundFilepath and nothing is loaded.
    ''' </summary>
    Public Shared Function loadZentaDexFamily(familyName As String, Optional searchDir As String = Nothing,
                                 Optional typeName As String = Nothing, Optional ByRef refSymbol As FamilySymbol = Nothing,
                                 Optional loadMsg As String = Nothing, Optional silent As Boolean = False, Optional subSearch As Boolean = True, Optional ByRef logStr As String = Nothing, Optional ByRef foundFilepath As String = Nothing, Optional findFileOnly As Boolean = False, Optional returnFirstType As Boolean = True) As Family

        ' Find family if it is in doc.  
        Dim f As Family = getFamilybyName(familyName, Nothing)
        foundFilepath = ""
        ' A family already in the document is returned without touching the disk; with
        ' findFileOnly this branch is skipped, so the file search still runs.
        If f IsNot Nothing AndAlso findFileOnly = False Then
            logStr &= "Family " & myWrap(familyName, """", False, False) & " found in project}"
            Dim refFamSymbols As ICollection(Of ElementId) = f.GetFamilySymbolIds()
            ' With no typeName, the first symbol id becomes refSymbol.
            If typeName Is Nothing AndAlso refFamSymbols IsNot Nothing AndAlso refFamSymbols.Count > 0 Then
                refSymbol = myGetElement(refFamSymbols.First, Nothing)

            Else
                ' With returnFirstType, the first type is set as a fallback before the name
                ' search, which replaces it on a match.
                If returnFirstType Then refSymbol = myGetElement(refFamSymbols.First, Nothing)
                If refFamSymbols IsNot Nothing AndAlso refFamSymbols.Count > 0 Then

                    For Each Id In refFamSymbols
                        Dim fsym = TryCast(Id.myGetElement(Nothing), FamilySymbol)
                        ' Every symbol checked before the match, and the match itself, is
                        ' activated by myActivate.
                        fsym.myActivate
                        If fsym.Name.Equals(typeName) Then

                            refSymbol = fsym
                            logStr &= "Type " & myWrap(typeName, """", False, False) & " found}"
                            Exit For
                        End If
                    Next
                    ' The NOT FOUND entry is written only if refSymbol is still empty after the
                    ' fallback and the loop.
                    If refSymbol Is Nothing Then logStr &= "Type " & myWrap(typeName, """", False, False) & " NOT FOUND}"
                End If

            End If

            Return f
        End If

        ' An empty or blank searchDir falls back to Command.arFamilies, and addSlashtoFolder is
        ' applied because paths are later joined by plain concatenation.
        If String.IsNullOrWhiteSpace(searchDir) Then
            searchDir = Command.arFamilies
        End If
        searchDir = addSlashtoFolder(searchDir)
        If loadMsg Is Nothing Then loadMsg = "Load the default ZentaDex family " & (familyName) & "?"
        ' Defaults to Yes, so silent and findFileOnly calls go ahead without a prompt; any answer
        ' other than Yes skips the whole block, and the function ends returning Nothing.
        Dim se As Microsoft.VisualBasic.MsgBoxResult = MsgBoxResult.Yes

        If (silent = False And findFileOnly = False) Then
            se = MsgBox(loadMsg, MsgBoxStyle.YesNoCancel)
        End If
        If se = MsgBoxResult.Yes Then
            ' Adds .rfa unless the name already contains it anywhere, so "Door" becomes
            ' "Door.rfa".
            If familyName.Contains(".rfa") = False Then familyName = familyName & ".rfa"
            ' A file directly in searchDir is used as is; otherwise subfolders are searched only
            ' when subSearch is set.
            If File.Exists(searchDir & familyName) = False Then
                If subSearch Then
                    If Directory.Exists(searchDir) = False Then
                        logStr &= "Search Directory " & myWrap(searchDir, """", False, False) & " does not exist. Please correct.}"
                        Return Nothing
                    End If

                    Dim flist As FileInfo() = findfiles(searchDir, familyName, SearchOption.AllDirectories, True, False)
                    ' An upper bound above zero means two or more matches in the tree, and the
                    ' load is refused rather than one being picked; e.g. copies under two
                    ' different subfolders give upper bound 1 and a Nothing result.
                    If flist IsNot Nothing AndAlso flist.GetUpperBound(0) > 0 Then
                        Dim ext As String = ""
                        For Each fn As FileInfo In flist
                            ext &= fn.FullName & "}"
                        Next

                        If silent = False Then
                            MsgBox("Multiple families of the same name found in different folders. Please correct}" & ext)
                        End If
                        logStr &= "Multiple families of the same name found in different folders. Please correct}" & ext
                        Return Nothing
                    ElseIf flist IsNot Nothing AndAlso flist.GetUpperBound(0) = 0 Then
                        ' With exactly one match, searchDir is switched to that file's folder, so
                        ' the later load and foundFilepath use it.
                        searchDir = addSlashtoFolder(flist(0).Directory.FullName.ToString)
                        logStr &= "Found family " & myWrap(familyName, """", False, False) & " in  " & myWrap(searchDir, """", False, False) & "}"
                        foundFilepath = searchDir & familyName
                    Else
                        If silent = False Then
                            MsgBox("Unable to find family file. " & searchDir & familyName)
                        End If
                        logStr &= "Unable to find family file " & myWrap(familyName, """", False, False) & " in " & myWrap(searchDir, """", False, False) & "}"
                        Return Nothing
                    End If


                Else
                    If silent = False Then
                        MsgBox("Unable to find family file. " & searchDir & familyName)
                    End If
                    logStr &= "Unable to find family file " & myWrap(familyName, """", False, False) & " in " & myWrap(searchDir, """", False, False) & "}"
                    Return Nothing
                End If
            Else
                foundFilepath = searchDir & familyName
            End If
            ' With findFileOnly, the path is already in foundFilepath, and f is returned as found
            ' in the document, possibly Nothing.
            If findFileOnly Then
                Return f
            End If

            ' A non-modifiable document has no open transaction, so one is opened here through
            ' transStart and closed with transStop after loading; a transaction the caller already
            ' has running is used as is.
            Dim fileOpen As Boolean = Not MYactiveDoc.doc.IsModifiable
            If fileOpen Then transStart("LoadFamily", False)

            ' LoadFamily fills f through its ByRef argument; a False result is only logged, and f
            ' is still returned.
            If MYactiveDoc.doc.LoadFamily(searchDir & familyName, f) = False Then
                logStr &= "Load of family " & searchDir & familyName & " failed.}"
            ElseIf Not f Is Nothing Then
                logStr &= "Family loaded " & f.Name & " from " & searchDir & "}"
                Dim refFamSymbols As ICollection(Of ElementId) = f.GetFamilySymbolIds()

                ' Type selection mirrors the in-document branch, except that only the matched
                ' symbol is activated.
                If typeName Is Nothing AndAlso refFamSymbols IsNot Nothing AndAlso refFamSymbols.Count > 0 Then
                    refSymbol = myGetElement(refFamSymbols.First, Nothing)

                Else
                    If refFamSymbols IsNot Nothing AndAlso refFamSymbols.Count > 0 Then
                        If returnFirstType Then refSymbol = myGetElement(refFamSymbols.First, Nothing)
                        For Each Id In refFamSymbols
                            Dim fsym = TryCast(Id.myGetElement(Nothing), FamilySymbol)
                            If fsym.Name.Equals(typeName) Then
                                refSymbol = fsym
                                refSymbol.myActivate
                                Exit For
                            End If
                        Next
                        If refSymbol Is Nothing Then logStr &= "Type " & myWrap(typeName, """", False, False) & " NOT FOUND}"
                    End If

                End If

            End If
            If fileOpen Then
                transStop(True, False, False)
            End If

            Return f

        End If
    End Function

    Public Shared Function locationAsXYZ(l As Location) As XYZ
        ' Only point-based locations yield a point; curve-based and any other locations return
        ' Nothing.
        Dim lp As LocationPoint = TryCast(l, LocationPoint)
        If lp IsNot Nothing Then
            Return lp.Point
        Else
            If TryCast(l, LocationCurve) IsNot Nothing Then
                XYZ.BasisX.ToString()
            End If
            Return Nothing
        End If
    End Function

    Public Shared Function makeViewInactive(v As View) As Boolean
        ' If v is not the active view, there is nothing to do and True is returned.
        If v.Document.ActiveView.Id.IntegerValue <> v.Id.IntegerValue Then
            Return True
        End If

        Dim openviews As List(Of UIView) = getopenviews(v.Document, Nothing, Nothing)

        ' The active view cannot be switched while the document is modifiable, so the call stops
        ' with a message and returns False.
        If v.Document.IsModifiable Then
            MsgBox("Unable to swap active view with an open transaction")
            Return False
        End If

        Dim uidoc As New UIDocument(v.Document)
        ' With several open views, the first one other than v is made active; a failure shows the
        ' exception and returns False.
        If openviews.Count > 1 Then
            For Each uiv As UIView In openviews
                If uiv.ViewId.IntegerValue <> v.Id.IntegerValue Then
                    Try
                        uidoc.ActiveView = v.Document.GetElement(uiv.ViewId)
                        Return True
                    Catch ex As Exception
                        MsgBox(ex.Message & vbNewLine & ex.StackTrace)
                        Return False
                    End Try

                End If
            Next

        Else
            ' With only v open, the view from getViewByName is activated instead; any failure
            ' returns False without a message.
            Dim fallbackView As View = getViewByName(Nothing, v.Document, ViewType.Undefined, False, True)
            Try
                uidoc.ActiveView = fallbackView
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Simple was to convert list(Of Material) to ICollection(of ElementId to be used with filter.hassharedparamater()
    ''' </summary>
    Public Shared Function materialSetasIDset2014(es As List(Of Autodesk.Revit.DB.Material)) As List(Of ElementId)

        ' Collects the Id of each material in list order; an empty input gives an empty list.
        Dim list As ICollection(Of ElementId) = New List(Of ElementId)
        For Each e In es
            list.Add(e.Id)
        Next
        Return list
    End Function

    ''' <summary>
    ''' Find min, max or midpoint of bounding box
    ''' </summary>
    ''' <param name="e">Element to find</param>
    ''' <param name="min">true for min, false for max</param>
    ''' <param name="mid">Returns the midle</param>
    Public Shared Function minMaxMid(e As Element, Optional min As Boolean = True, Optional mid As Boolean = False) As XYZ
        ' Passing Nothing for the view gives the element's model bounding box; elements without
        ' one return Nothing.
        Dim bbox As BoundingBoxXYZ = e.get_BoundingBox(Nothing)
        If bbox Is Nothing Then Return Nothing
        ' mid wins over min, so min chooses between the two corners only when mid is False.
        If mid Then Return XYZMath.FindMidPoint(bbox.Min, bbox.Max)
        If min Then Return bbox.Min
        Return bbox.Max
    End Function

    Public Shared Function mm2f(Value As Double) As Double
        ' Converts millimetres to feet, Revit's internal length unit, at 304.8 mm per foot; 1000
        ' gives about 3.281.
        Return Value / 304.8
    End Function

    Public Shared Function drawDetailLine(pt As XYZ, Optional pt2 As XYZ = Nothing, Optional text As String = "", Optional doc As Document = Nothing, Optional view As View = Nothing, Optional length As Double = 0) As DetailCurve
        If pt Is Nothing Then Return Nothing
        If doc Is Nothing Then doc = MYactiveDoc.doc
        ' A missing doc or view falls back to MYactiveDoc.doc or setActiveView.
        If view Is Nothing Then view = setActiveView(Nothing, Nothing)
        If pt2 Is Nothing Then
            ' Without pt2, the end point is offset by length along both the view's right and up
            ' directions; the default of 10 gives a 45 degree line about 14.14 feet long in the
            ' view plane.
            If length = 0 Then length = 10
            pt2 = pt.Add(view.RightDirection.Multiply(length)).Add(view.UpDirection.Multiply(length))
        End If
        ' Points closer than the application's ShortCurveTolerance return Nothing, since
        ' Line.CreateBound rejects a line that short.
        If XYZMath.FindDistance(pt, pt2, False) < MYactiveApp.app.ShortCurveTolerance Then Return Nothing
        Using t As New Transaction(doc, "Line")
        ' A transaction is started only when none is open and is committed only if it was started
        ' here, so the helper also works inside a caller's transaction.
        If doc.IsModifiable = False Then
            t.Start()
        End If

        Dim dc As DetailCurve
        Dim line1 As Line = Line.CreateBound(pt, pt2)

        If Not String.IsNullOrWhiteSpace(text) Then
            ' With text set, notes are placed at both ends, the end note carrying an "-a" suffix.
            placeNote(text, 5, view, False, pt, "Location for note", Nothing)
            placeNote(text & "-a", 5, view, False, pt2, "Location for note", Nothing)
        End If


        Dim aLine As Line = Line.CreateBound(pt, pt2)

        dc = doc.Create.NewDetailCurve(view, aLine)

        If t.HasStarted Then t.Commit()
        Return dc
        End Using
    End Function

    ''' <summary>
    ''' draw a detail line using a given point and offset direction
    ''' </summary>
    ''' <param name="pt">XYZ point</param>
    ''' <param name="dir">XYZ Direction</param>
    ''' <param name="text">text label for line</param>
    ''' <param name="doc">document</param>
    ''' <param name="view">view for detail</param>
    Public Shared Function drawDetailLineUsingDir(pt As XYZ, Optional dir As XYZ = Nothing, Optional text As String = "", Optional doc As Document = Nothing, Optional view As View = Nothing) As DetailCurve
        If doc Is Nothing Then doc = MYactiveDoc.doc
        If view Is Nothing Then view = setActiveView(Nothing, Nothing)
        ' dir gives both direction and length: the line runs from pt to pt plus dir, so the
        ' default (10,10,0) ends 10 feet along model X and Y.
        If dir Is Nothing Then dir = New XYZ(10, 10, 0)

        Using t As New Transaction(doc, "Line")
        ' Same transaction rule as drawDetailLine: started only when none is open, committed only
        ' if started here.
        If doc.IsModifiable = False Then
            t.Start()
        End If

        Dim dc As DetailCurve

        Line.CreateUnbound(pt, dir)

        If Not String.IsNullOrWhiteSpace(text) Then

            placeNote(text, 5, view, False, pt, "Location for note", Nothing)
            placeNote(text & "-a", 5, view, False, pt.Add(dir), "Location for note", Nothing)


        End If


        Dim aLine As Line = Line.CreateBound(pt, pt.Add(dir))

        dc = doc.Create.NewDetailCurve(view, aLine)

        If t.HasStarted Then t.Commit()

        Return dc
        End Using
    End Function


End Class
