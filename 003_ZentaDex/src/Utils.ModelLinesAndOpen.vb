' Revit add-in helpers that draw model lines, move family elements between subcategories, fill the
' shared active-document holders, show a pick-list dialog, open files in their associated
' application and activate views. myDocInit fills MYactiveDoc.doc, MYactiveUIDoc.uidoc and
' MYactiveApp.app, and most other methods fall back to those holders when no document is passed,
' so it has to run first. drawModelLine and both modelLineatPoint overloads create model curves,
' and moveElementsFromCat1toCat2 changes element parameters, so a Revit transaction must be open
' when they are called. openviews sends each view id through openView, which writes its progress
' into a caller-held log string.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Visual
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.CompilerServices
Imports Microsoft.Win32

Partial Public Class Utils
    ''' <summary>
    ''' Draws a model line from pt to pt2 on a sketch plane that contains it. When pt2 is omitted,
    ''' the end is pt offset by (10,10,0), so pt (0,0,0) gives an end at (10,10,0). Any exception
    ''' during creation is swallowed, so the caller gets Nothing instead of an error.
    ''' </summary>
    Public Shared Function drawModelLine(pt As XYZ, Optional pt2 As XYZ = Nothing, Optional text As String = "") As ModelLine
        If pt2 Is Nothing Then
            pt2 = pt.Add(New XYZ(10, 10, 0))
        End If

        ' Line.CreateBound throws for points closer than the application's short curve tolerance,
        ' so such inputs return Nothing before any line or note is created.
        If XYZMath.FindDistance(pt, pt2, False) < MYactiveApp.app.ShortCurveTolerance Then
            Return Nothing
        Else
            Dim ml As Line = Line.CreateBound(pt, pt2)
            ' The end note gets "-a" appended so that the two labels tell the start point from the
            ' end point.
            If Not String.IsNullOrWhiteSpace(text) Then
                placeNote(text, 5, Nothing, False, pt, "Location for note", Nothing)
                placeNote(text & "-a", 5, Nothing, False, pt2, "Location for note", Nothing)
            End If
            Dim dir As XYZ = ml.Direction
            Try
                ' NewModelCurve needs a plane that contains the curve. For a non-vertical line the
                ' plane is spanned by the direction and its cross product with Z. For direction
                ' (1,0,0) that product is (0,-1,0), which gives the horizontal XY plane through
                ' the start point. For a sloped line the second axis is horizontal and
                ' perpendicular, so the plane tilts with the line.
                If Not dir.Normalize.nearlyequals(XYZ.BasisZ, 0.001, False, True, -1) Then
                    Dim pOri As Plane = Plane.CreateByOriginAndBasis(ml.GetEndPoint(0), dir.Normalize, dir.Normalize.CrossProduct(XYZ.BasisZ).Normalize)
                    Dim sp As SketchPlane = SketchPlane.Create(MYactiveDoc.doc, pOri)
                    drawModelLine = TryCast(MYactiveDoc.doc.Create.NewModelCurve(ml, sp), ModelLine)
                Else
                    ' A direction along Z has a zero cross product with BasisZ, which cannot serve
                    ' as a plane axis. The XZ plane through the start point is used instead, and
                    ' it always contains a vertical line through that point.
                    Dim pOri As Plane = Plane.CreateByOriginAndBasis(ml.GetEndPoint(0), XYZ.BasisX, XYZ.BasisZ)
                    Dim sp As SketchPlane = SketchPlane.Create(MYactiveDoc.doc, pOri)
                    drawModelLine = TryCast(MYactiveDoc.doc.Create.NewModelCurve(ml, sp), ModelLine)
                End If
            Catch ex As Exception
            End Try
            Return drawModelLine
        End If
    End Function
    ''' <summary>
    ''' Draws a model line starting at pt whose length and direction both come from dir, so dir
    ''' (0,0,5) gives a 5-unit vertical line. It chooses the sketch plane by the same rule as
    ''' drawModelLine, but it has no short-curve check. A failure is swallowed and the function
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function modelLineatPoint(pt As XYZ, dir As XYZ) As ModelLine
        Dim ml As Line = Line.CreateBound(pt, pt.Add(dir))
        Dim pOri As Plane
        Dim sp As SketchPlane
        Try
            If Not dir.Normalize.nearlyequals(XYZ.BasisZ, 0.001, False, True, -1) Then
                pOri = Plane.CreateByOriginAndBasis(pt, ml.Direction, ml.Direction.CrossProduct(XYZ.BasisZ).Normalize)
                sp = SketchPlane.Create(MYactiveDoc.doc, pOri)
                modelLineatPoint = TryCast(MYactiveDoc.doc.Create.NewModelCurve(ml, sp), ModelLine)
            Else
                pOri = Plane.CreateByOriginAndBasis(ml.GetEndPoint(0), XYZ.BasisX, XYZ.BasisZ)
                sp = SketchPlane.Create(MYactiveDoc.doc, pOri)
                modelLineatPoint = TryCast(MYactiveDoc.doc.Create.NewModelCurve(ml, sp), ModelLine)
            End If
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' Uses the caller's sketch plane as given. If the line pt to pt+dir does not lie in that
    ''' plane, NewModelCurve throws, and unlike the other overload the exception reaches the caller.
    ''' </summary>
    Public Shared Function modelLineatPoint(pt As XYZ, dir As XYZ, sp As SketchPlane) As ModelLine
        Dim ml As Line = Line.CreateBound(pt, pt.Add(dir))
        Return TryCast(MYactiveDoc.doc.Create.NewModelCurve(ml, sp), ModelLine)
    End Function

    ''' <summary>
    ''' Works on a family document, where OwnerFamily is available. Elements whose subcategory
    ''' matches catFrom by name are reassigned to catTo, and the return value is the number of
    ''' elements changed. A catTo named like the family's own category is turned into Nothing, which
    ''' means "no subcategory", so the element belongs to the family category itself.
    ''' </summary>
    Public Shared Function moveElementsFromCat1toCat2(catFrom As Category, catTo As Category, Optional ByVal localDoc As Document = Nothing) As Integer
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        ' Elements are collected view by view, so only elements that some view can collect are
        ' processed. The Contains check keeps an id that appears in several views from being
        ' handled twice.
        Dim views As IList(Of Element) = _
          New FilteredElementCollector(localDoc) _
              .OfClass(GetType(View)) _
              .WhereElementIsNotElementType() _
              .ToElements()

        Dim collectedElementIds As IList(Of ElementId) = _
          New List(Of ElementId)

        Dim ownerCat As Category
        Dim allLinestyles As List(Of GraphicsStyle)

        For Each v As View In views
            Dim fec As IList(Of ElementId) =
                New FilteredElementCollector(localDoc, v.Id) _
                    .WhereElementIsNotElementType() _
                    .ToElementIds()

            For Each id As ElementId In fec
                If Not collectedElementIds.Contains(id) Then
                    collectedElementIds.Add(id)
                End If
            Next
        Next

        ' An element with no subcategory belongs to the family category. So when catFrom names the
        ' family category, elements whose Subcategory is Nothing count as matches.
        ownerCat = localDoc.OwnerFamily.FamilyCategory
        If catTo IsNot Nothing Then
            ' The line styles of the target category are loaded here. Curve elements take their
            ' new subcategory from this list, not from catTo.
            allLinestyles = getLineStyles(catTo.Name, localDoc, False, False)
            If catTo.Name = ownerCat.Name Then
                catTo = Nothing
            End If
        End If

        Dim modifiedcats As New SortedList

        Dim count As Int32 = 0

        For Each id As ElementId In collectedElementIds
            Try
                Dim e As Element = localDoc.GetElement(id)
                Dim gf As GenericForm = TryCast(e, GenericForm)
                If gf IsNot Nothing Then
                    ' There are three cases. With no subcategory and catFrom as the family
                    ' category, catTo is assigned. With catTo Nothing, a subcategory named catFrom
                    ' is cleared. Otherwise, a subcategory named catFrom is replaced with catTo.
                    If gf.Subcategory Is Nothing And ownerCat.Name = catFrom.Name Then

                        gf.Subcategory = catTo
                        count += 1
                    ElseIf catTo Is Nothing Then
                        If gf.Subcategory IsNot Nothing AndAlso gf.Subcategory.Name = catFrom.Name Then
                            ' Clearing goes through the Subcategory parameter, setting it to
                            ' element id -1, which is InvalidElementId. This returns the element
                            ' to the family category.
                            gf.myParameter("Subcategory").Set(New ElementId(-1))
                            count += 1
                        End If
                    Else
                        If gf.Subcategory.Name = catFrom.Name Then
                            gf.Subcategory = catTo
                            count += 1
                        End If
                    End If
                    Continue For
                End If
                Dim mt As ModelText = TryCast(e, ModelText)
                If mt IsNot Nothing Then
                    If mt.Subcategory Is Nothing And ownerCat.Name = catFrom.Name Then
                        mt.Subcategory = catTo
                        count += 1

                    ElseIf catTo Is Nothing Then
                        If mt.Subcategory IsNot Nothing AndAlso mt.Subcategory.Name = catFrom.Name Then
                            mt.myParameter("Subcategory").Set(New ElementId(-1))
                            count += 1
                        End If

                    Else
                        If mt.Subcategory.Name = catFrom.Name Then
                            mt.Subcategory = catTo
                            count += 1
                        End If
                    End If
                    Continue For
                End If
                ' A curve's subcategory is a GraphicsStyle, not a Category. The loop therefore
                ' picks the target-category style with the same GraphicsStyleType as the current
                ' one, so a projection style stays projection and a cut style stays cut. If no
                ' style matches, the subcategory is left as it was, but the count still goes up.
                Dim cbl As ModelCurve = TryCast(e, ModelCurve)
                If cbl IsNot Nothing Then
                    If cbl.Subcategory Is Nothing And ownerCat.Name = catFrom.Name Then
                        Dim gsTo As GraphicsStyle = TryCast(cbl.LineStyle, GraphicsStyle)
                        For Each gs As GraphicsStyle In allLinestyles
                            If gs.GraphicsStyleType = gsTo.GraphicsStyleType Then
                                cbl.Subcategory = gs
                                Exit For
                            End If
                        Next
                        count += 1
                    ElseIf catTo Is Nothing AndAlso cbl.Subcategory IsNot Nothing AndAlso cbl.Subcategory.Name = catFrom.Name Then
                        Dim gsTo As GraphicsStyle = cbl.Subcategory
                        For Each gs As GraphicsStyle In allLinestyles
                            If gs.GraphicsStyleType = gsTo.GraphicsStyleType Then
                                cbl.Subcategory = gs
                                Exit For
                            End If
                        Next
                        count += 1
                    Else
                        If cbl.Subcategory.Name = catFrom.Name Then
                            Dim gsTo As GraphicsStyle = cbl.Subcategory
                            For Each gs As GraphicsStyle In allLinestyles
                                If gs.GraphicsStyleType = gsTo.GraphicsStyleType Then
                                    cbl.Subcategory = gs
                                    Exit For
                                End If
                            Next
                            count += 1
                        End If
                    End If

                    Continue For
                End If
                Dim cbp As CurveByPoints = TryCast(e, CurveByPoints)
                If cbp IsNot Nothing Then
                    If cbp.Subcategory Is Nothing And ownerCat.Name = catFrom.Name Then
                        Dim gsTo As GraphicsStyle = TryCast(cbp.LineStyle, GraphicsStyle)
                        For Each gs As GraphicsStyle In allLinestyles
                            If gs.GraphicsStyleType = gsTo.GraphicsStyleType Then
                                cbp.Subcategory = gs
                                Exit For
                            End If
                        Next
                        count += 1

                    ElseIf catTo Is Nothing AndAlso cbp.Subcategory IsNot Nothing AndAlso cbp.Subcategory.Name = catFrom.Name Then
                        Dim gsTo As GraphicsStyle = cbp.Subcategory
                        For Each gs As GraphicsStyle In allLinestyles
                            If gs.GraphicsStyleType = gsTo.GraphicsStyleType Then
                                cbp.Subcategory = gs
                                Exit For
                            End If
                        Next
                        count += 1
                    Else
                        If cbp.Subcategory.Name = catFrom.Name Then
                            Dim gsTo As GraphicsStyle = cbp.Subcategory
                            For Each gs As GraphicsStyle In allLinestyles
                                If gs.GraphicsStyleType = gsTo.GraphicsStyleType Then
                                    cbp.Subcategory = gs
                                    Exit For
                                End If
                            Next
                            count += 1
                        End If
                    End If
                    Continue For
                End If
                Dim sl As SymbolicCurve = TryCast(e, SymbolicCurve)
                If sl IsNot Nothing Then
                    If sl.Subcategory Is Nothing And ownerCat.Name = catFrom.Name Then
                        Dim gsTo As GraphicsStyle = TryCast(sl.LineStyle, GraphicsStyle)
                        For Each gs As GraphicsStyle In allLinestyles
                            If gs.GraphicsStyleType = gsTo.GraphicsStyleType Then
                                sl.Subcategory = gs
                                Exit For
                            End If
                        Next
                        count += 1

                    ElseIf catTo Is Nothing AndAlso sl.Subcategory IsNot Nothing AndAlso sl.Subcategory.Name = catFrom.Name Then
                        Dim gsTo As GraphicsStyle = sl.Subcategory
                        For Each gs As GraphicsStyle In allLinestyles
                            If gs.GraphicsStyleType = gsTo.GraphicsStyleType Then
                                sl.Subcategory = gs
                                Exit For
                            End If
                        Next
                        count += 1
                    Else
                        If sl.Subcategory.Name = catFrom.Name Then
                            Dim gsTo As GraphicsStyle = sl.Subcategory
                            For Each gs As GraphicsStyle In allLinestyles
                                If gs.GraphicsStyleType = gsTo.GraphicsStyleType Then
                                    sl.Subcategory = gs
                                    Exit For
                                End If
                            Next
                            count += 1
                        End If
                    End If

                    Continue For
                End If

                ' A detail curve's style lives in the FAMILY_CURVE_GSTYLE_PLUS_INVISIBLE
                ' parameter, which holds a line style id. When that style's name equals catFrom,
                ' the parameter is set to the style named after catTo, or after the family
                ' category when catTo is Nothing. Elements without the parameter jump to n and are
                ' not counted.
                Dim dl As DetailCurve = TryCast(e, DetailCurve)
                If dl IsNot Nothing Then
                    If dl.get_Parameter(BuiltInParameter.FAMILY_CURVE_GSTYLE_PLUS_INVISIBLE) Is Nothing Then
                        GoTo n
                    End If
                    Dim StIDl As ElementId = dl.get_Parameter(BuiltInParameter.FAMILY_CURVE_GSTYLE_PLUS_INVISIBLE).AsElementId
                    Dim s As String = StIDl.myGetElement(Nothing).Name
                    Dim gs As GraphicsStyle = getLineStyle(s, Nothing, False)
                    If StIDl.myGetElement(Nothing).Name.Equals(catFrom.Name) Then
                        gs = getLineStyle(If(catTo Is Nothing, ownerCat.Name, catTo.Name), Nothing, False)
                        dl.get_Parameter(BuiltInParameter.FAMILY_CURVE_GSTYLE_PLUS_INVISIBLE).Set(gs.Id)
                    End If
                End If
n:
            Catch ex As Exception
                ' A failure on one element is logged and the loop goes on with the next id. Only
                ' changes that completed are counted.
                writelog(ex.Message & ex.StackTrace, "", False, False, False, False, False, False)
            End Try

        Next
        Return count
    End Function

    ''' <summary>
    ''' Points the shared holders at the active UI document. The family-document holder shares the
    ''' same document, so family helpers act on whatever document is active.
    ''' </summary>
    Public Shared Function myDocInit(app As UIApplication) As Object
        MYactiveDoc.doc = app.ActiveUIDocument.Document
        MYactiveFam.famDoc = MYactiveDoc.doc
        MYactiveUIDoc.uidoc = app.ActiveUIDocument
        MYactiveApp.app = app.Application
    End Function
    ''' <summary>
    ''' Also stores the command data. Errors are swallowed after the assignments made so far, so
    ''' with no active document the app and command data are set while the document holders may not
    ''' be.
    ''' </summary>
    Public Shared Function myDocInit(commandData As ExternalCommandData) As Object

        Try
            MYactiveCommandData.commdata = commandData
            MYactiveApp.app = commandData.Application.Application
            MYactiveUIDoc.uidoc = commandData.Application.ActiveUIDocument
            MYactiveDoc.doc = commandData.Application.ActiveUIDocument.Document
            MYactiveFam.famDoc = MYactiveDoc.doc
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Splits the text on CRLF. Input with one entry, or with an empty second piece such as "a"
    ''' &amp; vbCrLf, returns the first entry without a dialog. The loop stops before the last
    ''' piece: "a" &amp; vbCrLf &amp; "b" &amp; vbCrLf splits into "a", "b", "" and lists a and b.
    ''' After OK, the first column of the first selected row is returned.
    ''' </summary>
    Public Shared Function mypickList(ents As String) As String
        Dim pl As New pickList
        Dim arrStr As String() = Split(ents, vbCrLf)
        If UBound(arrStr) = 0 OrElse arrStr(1) = "" Then
            mypickList = arrStr(0)
            Exit Function
        End If

        For i As Integer = 0 To UBound(arrStr) - 1
            Dim Item As New ListViewItem(arrStr(i).ToString(), 0)
            pl.lvGen.Items.AddRange(New ListViewItem() {Item})

        Next
        pl.lvGen.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        If DialogResult.OK = pl.ShowDialog Then mypickList = pl.lvGen.SelectedItems(0).SubItems(0).Text
    End Function

    ''' <summary>
    ''' Lists every array entry. A single-element array returns that element without showing the
    ''' dialog. Cancelling the dialog returns Nothing.
    ''' </summary>
    Public Shared Function mypickList(ents() As String) As String
        Dim pl As New pickList
        Dim arrStr As Object() = ents
        If arrStr.GetUpperBound(0) = 0 Then
            mypickList = arrStr(0)
            Exit Function
        End If
        For i As Integer = 0 To UBound(arrStr)
            Dim Item As New ListViewItem(arrStr(i).ToString(), 0)
            pl.lvGen.Items.AddRange(New ListViewItem() {Item})
        Next
        pl.lvGen.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        If DialogResult.OK = pl.ShowDialog Then Return pl.lvGen.SelectedItems(0).SubItems(0).Text
        Return Nothing
    End Function
    ''' <summary>
    ''' An id that resolves to no element yields the text "Not found" instead of Nothing.
    ''' </summary>
    Public Shared Function namebyID(id As ElementId, Optional ByVal doc As Document = Nothing) As String
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim elm As Element = doc.GetElement(id)

        If elm Is Nothing Then
            Return "Not found"
        Else
            Return elm.Name
        End If
    End Function
    ''' <summary>
    ''' Returns True when t1 is at or after the current local time, so a t1 one day ahead gives True
    ''' and a t1 one hour ago gives False.
    ''' </summary>
    Public Shared Function nowIsBeforeDate(t1 As Date) As Boolean
        Dim d As Date = Date.Now
        If Date.Compare(t1, d) >= 0 Then
            nowIsBeforeDate = True
        Else
            nowIsBeforeDate = False
        End If
    End Function
    'returns true if ok for nemeric sort 
    Public Shared Function numericSortrequired(str() As String, field As Integer, Optional fieldSplitChar As String = ",") As Boolean
        Dim loopCount As Long = 0
        Dim failCount As Long = 0
        Dim lowestIndex As Long
        Dim highestIndex As Long
        ' Field numbers are 1-based, and anything below 1 is treated as the first field. The split
        ' uses only the first character of fieldSplitChar.
        If field < 1 Then field = 1
        '  failure is OK would mean not part numbers
        'success in an oversized index means less likely a number sort
        For i As Integer = str.GetLowerBound(0) To str.GetUpperBound(0)
            Dim sp() As String = str(i).Split(CChar(fieldSplitChar))
            Try
                ' Records where the text found by findFirstNum starts within the chosen field,
                ' tracking the lowest and highest positions. Strings with no match are only
                ' counted and do not affect the range.
                If findFirstNum(sp(field - 1), 1) IsNot Nothing Then
                    Dim indexofFirstDigitOccurance As Integer = sp(field - 1).IndexOf(findFirstNum(sp(field - 1), 1))
                    If loopCount = 0 Then lowestIndex = indexofFirstDigitOccurance
                    If loopCount = 0 Then highestIndex = indexofFirstDigitOccurance
                    If indexofFirstDigitOccurance < lowestIndex Then lowestIndex = indexofFirstDigitOccurance
                    If indexofFirstDigitOccurance > highestIndex Then highestIndex = indexofFirstDigitOccurance
                    loopCount += 1
                Else
                    failCount += 1
                End If
            Catch ex As Exception
                ' A string that has fewer fields than requested throws on sp(field - 1), which
                ' ends the check with False.
                Return False
            End Try
        Next

        ' Positions 1 and 6 give a spread of 5, which returns False. Positions that differ by 4 or
        ' less return True. So does an array where no string yields a match, since both positions
        ' stay 0.
        If highestIndex - lowestIndex > 4 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes each character of str to the debug output together with its Asc and AscW codes.
    ''' </summary>
    Public Shared Function oneByOneChars(str As String)
        For i As Integer = 0 To str.Length - 1
            Dim s As String = str(i)
            Debug.Print(s & ":" & Asc(s))
            Debug.Print(AscW(s))
        Next
    End Function
    ''' <summary>
    ''' Tries the name as given, then with quotes stripped, then wrapped by wrap. If none of these
    ''' exists, it shows a message and returns before starting anything.
    ''' </summary>
    Public Shared Function openFileInDefApp(fname As String, Optional wait As Boolean = False, Optional myReadOnly As Boolean = False)
        Dim exst As Boolean = System.IO.File.Exists(fname)
        If Not exst Then
            fname = stripQuote(fname)
            exst = System.IO.File.Exists(fname)
            If Not exst Then
                fname = wrap(fname, False, False, ",")
                exst = System.IO.File.Exists(fname)
                If Not exst Then
                    MsgBox("File " & fname & "does not exist")
                    Exit Function
                End If
            End If
        End If
        Dim sc As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        ' The file path is used as the process file name, so the file opens in its associated
        ' application when the start goes through the shell. The wait cursor covers only the start
        ' and the window activation.
        Using pProcess As New Process
        pProcess.StartInfo.FileName = fname
        pProcess.Start()
        ' Brings to the front the window identified by the value getFileNameOrPath derives from
        ' the path.
        windowUtils.windowToFront(getFileNameOrPath(fname, False, False), Nothing)
        Cursor.Current = sc
        If wait Then
            Dim st As Integer = 0
            While pProcess Is Nothing And st < 20
                Thread.Sleep(1000)
                st += 1
            End While
            Try
                ' WaitForExit throws when no process is associated, for example when an already
                ' running application takes the file. In that case the code falls back to waiting
                ' until the window identified by the file's name closes.
                pProcess.WaitForExit()
            Catch ex As Exception
                windowUtils.waitForWindowtoClose(getFileNameOrPath(fname, False, False))
                Exit Function
            End Try
        End If
        End Using
    End Function
    ''' <summary>
    ''' Opens and zooms each view in the active UI document. The per-view log strings are discarded.
    ''' </summary>
    Public Shared Function openviews(vIDs As List(Of ElementId))

        For Each vID As ElementId In vIDs
            Dim log As String = ""
            openView(vID, Nothing, log, True)
        Next
    End Function
    ''' <summary>
    ''' Activates the view with id vID in the given or active UI document and returns it, appending
    ''' "{"-separated entries to log. A missing view logs "Could not find" and returns Nothing. A
    ''' failure while activating logs the error and also ends with Nothing.
    ''' </summary>
    Public Shared Function openView(vID As ElementId, Optional ByVal localUIDoc As UIDocument = Nothing, Optional ByRef log As String = "", Optional zoomExtents As Boolean = False)
        If localUIDoc Is Nothing Then localUIDoc = MYactiveUIDoc.uidoc
        Dim view As View = CType(localUIDoc.Document.GetElement(vID), View)

        If view Is Nothing Then
            log = log & "Could not find{" & vID.IntegerValue.ToString & "}"
            Return Nothing
        End If
        ' Views that cannot be printed, except schedules, are not activated. The code logs them as
        ' ignored, calls setActiveView for the document, and returns whatever view is then active.
        If Not view.CanBePrinted And view.ViewType <> ViewType.Schedule Then
            If view.GetTypeId <> ElementId.InvalidElementId Then
                log = log & "Ignoring View{" & view.Name & "{" & view.GetTypeId.myGetElement(Nothing).Name & "}"
                setActiveView(view.Document, Nothing)
                Return view.Document.ActiveView
            Else
                log = log & "Ignoring View{" & view.Name & "{" & "}"
                setActiveView(view.Document, Nothing)
                Return view.Document.ActiveView
            End If
        End If
        Try
            localUIDoc.ActiveView = view
            log = log & "Opened{" & view.Name & "{" & If(view.GetTypeId <> ElementId.InvalidElementId, view.GetTypeId.myGetElement(Nothing).Name, "") & "}"
            If zoomExtents Then
                ' A UIView exists only for open views, so this lookup must come after setting
                ' ActiveView. Views are matched by integer id value, and zoom-to-fit is applied
                ' only to the first match.
                Dim uviews As List(Of UIView) = localUIDoc.GetOpenUIViews

                For Each uv As UIView In uviews
                    If uv.ViewId.IntegerValue = view.Id.IntegerValue Then
                        uv.ZoomToFit()
                        Exit For
                    End If
                Next
            End If
            Return view
        Catch ex As Exception
            log = log & "Failed opening{" & view.Name & "{" & ex.Message & "}"
            writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
        End Try

    End Function
End Class
