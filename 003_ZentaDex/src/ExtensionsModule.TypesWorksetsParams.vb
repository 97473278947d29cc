' Extension helpers for a Revit add-in, covering several areas: collecting element types, worksets
' and sheet schedules from a document; reading and writing parameter, phase and worksharing
' information; renumbering and zero-padding text; and small geometry conversions. Several
' collectors fall back to MYactiveDoc.doc when no document is passed, so they depend on that
' shared active-document holder being set. The string helpers work together: myIncrement finds a
' number with findLastNum, re-pads it with myPadNum and writes it back with myReplace.
' myPadAllNums gathers the digit runs first and then hands each one to padWholeNum. The setter
' branch of myPhase ends by calling its own getter branch.
Imports System.Windows.Forms
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.IFC
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.Mechanical
Imports System.Math
Imports ZentaDex.Utils.TextAffectingTooltipParameter
Imports Autodesk.Revit

Partial Module ExtensionsModule

    <System.Runtime.CompilerServices.Extension>
    Function myGetSchedules(viewSheet As ViewSheet) As IEnumerable(Of ViewSchedule)

        Dim doc As Object = viewSheet.Document
        ' The collector is scoped to the sheet's own view id, so it only finds schedule instances
        ' placed on this sheet.
        Dim ScheduleSheetInstances As Object = New FilteredElementCollector(doc,
           viewSheet.Id _
           ).OfClass(GetType(ScheduleSheetInstance)) _
           .ToElements.OfType(Of ScheduleSheetInstance)

        Dim schedules As New List(Of ViewSchedule)
        For Each sheetInstance As ScheduleSheetInstance In ScheduleSheetInstances
            Dim scheduleId As Object = sheetInstance.ScheduleId
            ' Instances whose schedule id is invalid, or that do not resolve to a ViewSchedule,
            ' are skipped rather than added as Nothing.
            If scheduleId <> ElementId.InvalidElementId Then
                Dim schedule As Object = TryCast(doc.GetElement(scheduleId), ViewSchedule)
                If schedule IsNot Nothing Then
                    schedules.Add(schedule)
                End If
            End If
        Next
        ' An empty result comes back as Nothing rather than an empty list, so callers must
        ' null-check before iterating.
        If schedules.Count = 0 Then Return Nothing
        Return schedules

    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myGetSortedWallTypes(doc As Document, Optional includeKind As Boolean = False) As SortedList(Of String, WallType)
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim col = New FilteredElementCollector(doc)
        col.OfClass(GetType(WallType)).WhereElementIsElementType

        Dim wtsList As New SortedList(Of String, WallType)
        For Each wtf As WallType In col
            Dim key As String = wtf.Name
            If includeKind Then
                key = wtf.Kind.ToString & ":" & key
            End If
            ' On a key clash, the wall kind is appended to make the key unique. If that suffixed
            ' key also exists already, SortedList.Add throws.
            If wtsList.ContainsKey(key) = False Then
                wtsList.Add(key, wtf)
            Else
                wtsList.Add(key & ":" & wtf.Kind, wtf)
            End If
        Next
        Return wtsList
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myGetTypeName(eID As ElementId, Optional doc As Document = Nothing) As String
        If doc Is Nothing Then doc = MYactiveDoc.doc
        If eID.Equals(ElementId.InvalidElementId) Then
            myGetTypeName = ""
        Else
            Dim e = myGetElement(eID, doc)
            If e Is Nothing Then
                myGetTypeName = ""
            Else
                myGetTypeName = e.Name
            End If
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myGetWallTypes(doc As Document, Optional thickest As Boolean = False) As List(Of WallType)
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim col = New FilteredElementCollector(doc)
        col.OfClass(GetType(WallType)).WhereElementIsElementType

        Dim wtsList As New List(Of WallType)
        ' With thickest set, the list holds a single entry with the greatest Width. On a tie, the
        ' first type found wins because the test is strictly greater. If no type has a positive
        ' width, that single entry is Nothing.
        If thickest = False Then
            For Each wtf As WallType In col
                wtsList.Add(wtf)
            Next
        Else
            Dim thickestwtf As WallType = Nothing
            Dim wallwidth As Double = 0
            For Each wtf As WallType In col
                If wtf.Width > wallwidth Then
                    thickestwtf = wtf
                    wallwidth = thickestwtf.Width
                End If
            Next
            wtsList.Add(thickestwtf)
        End If
        Return wtsList
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myGetFloorTypes(doc As Document, Optional name As String = Nothing, Optional ignoreFoundationSlabs As Boolean = True) As List(Of FloorType)
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim col = New FilteredElementCollector(doc)
        col.OfClass(GetType(FloorType)).WhereElementIsElementType

        Dim TypesList As New List(Of FloorType)
        For Each scf As FloorType In col
            ' Foundation slabs are excluded by default. Pass ignoreFoundationSlabs = False to
            ' include them.
            If ignoreFoundationSlabs = True AndAlso scf.IsFoundationSlab = True Then Continue For
            If name Is Nothing Then
                TypesList.Add(scf)
            Else
                ' The name must equal the type name exactly. Several types may match, which is why
                ' a list is returned.
                If name = scf.Name Then
                    TypesList.Add(scf)
                End If
            End If
        Next
        Return TypesList
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myGetWorksets(doc As Document, Optional worksetKind As WorksetKind = WorksetKind.UserWorkset) As List(Of Workset)
        ' A non-workshared document yields Nothing, not an empty list.
        If doc.IsWorkshared = False Then Return Nothing
        Dim col = New FilteredWorksetCollector(doc).OfKind(worksetKind)
        Dim worksetIDs = col.ToWorksetIds
        Dim wsTable As WorksetTable = doc.GetWorksetTable()
        ' Worksets are keyed by name, so the returned list is ordered by workset name. Two
        ' worksets with the same name would make Add throw.
        Dim worksetList As New SortedList(Of String, Workset)
        For Each worksetId As WorksetId In worksetIDs
            Dim curWorkset As Workset = wsTable.GetWorkset(worksetId)
            worksetList.Add(curWorkset.Name, wsTable.GetWorkset(worksetId))
        Next
        Return worksetList.Values.ToList
    End Function

    'puts an id into a IDlst
    <System.Runtime.CompilerServices.Extension>
    Function myIDtoIDList(id As ElementId) As List(Of ElementId)
        If id Is Nothing Then Return Nothing
        myIDtoIDList = New List(Of ElementId) From {id}
    End Function

    'increments a string udring pattern matching  ei ¶(1) will increment to ¶(2)
    <System.Runtime.CompilerServices.Extension>
    Function myIncrement(value As String, Optional inc As Integer = 1, Optional mustHaveBracket As Boolean = True, Optional numsOnly As Boolean = True) As String
        ' The Do loop body runs at most once, because every branch inside it returns. The code
        ' after the loop is reached only for null or whitespace input, which yields "(1)" or "1".
        If numsOnly Then
            Do Until String.IsNullOrWhiteSpace(value)
                'only increment the last digit
                Dim isdecimal As Boolean = value.Contains(".") Or value.Contains("-")
                Dim FoundNum As String = findLastNum(value, 1, isdecimal)
                If mustHaveBracket Then
                    If value.Contains("(") AndAlso FoundNum IsNot Nothing Then
                        ' The incremented value is re-padded to the length of the found digits, so
                        ' zero-padded text keeps its width. The result replaces the found number
                        ' through myReplace.
                        Dim i As Integer = CInt(FoundNum) + inc
                        Dim S As String = i.ToString
                        S = myPadNum(i.ToString, FoundNum.Length)
                        Return myReplace(value, FoundNum, S, True, True)
                    Else ' we need to add bacets
                        ' With brackets required and no "(" or no number in the value, the
                        ' existing text is left alone and "(1)" is appended.
                        Return value & "(1)"
                    End If
                ElseIf FoundNum IsNot Nothing Then
                    Dim i As Integer = CInt(FoundNum) + inc
                    Dim S As String = i.ToString
                    S = myPadNum(i.ToString, FoundNum.Length)
                    Return myReplace(value, FoundNum, S, True, True)
                Else
                    ' Without the bracket requirement, text that contains no number just gets "1"
                    ' appended.
                    Return value & "1"
                End If
            Loop
            If mustHaveBracket Then
                Return "(1)"
            Else
                Return "1"
            End If
        Else
            ' In the alphabetic mode, a trailing digit sends the call back into the numeric mode.
            ' Otherwise only the last character is stepped by incDecNoOrAlpha.
            Dim lastChar As String = value.Last
            If IsNumber(lastChar) Then Return myIncrement(value, inc, mustHaveBracket, True)
            'this increments character or Number value  retursn 1 AFTER 0 and AA after Z if you input A
            Dim incVal As String = incDecNoOrAlpha(lastChar, 1)
            Return value.Substring(0, value.Length - 1) & incVal
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myInsertRow(s As String(,), a As String()) As String(,)
        'inserts a row (which is a string array) into an existing row adding new cells jsut beyond the columns if required
        'pass in s (the string array(,))and a (the string array to add)

        If a Is Nothing Then Return s
        If s Is Nothing Then
            ' With no existing table, the result is a single row as wide as a.
            Dim sr = New String(0, a.GetUpperBound(0)) {}
            For j = 0 To a.GetUpperBound(0)
                sr(0, j) = a(j)
            Next
            Return sr
        End If

        ' The new table has one more row, and its width is the larger of the old width and the new
        ' row's length. For example, s with bounds (1,2) plus a row of 5 values gives bounds
        ' (2,4): 3 rows by 5 columns.
        Dim sr1(s.GetUpperBound(0) + 1, Math.Max(s.GetUpperBound(1), a.GetUpperBound(0))) As String
        initArray(sr1, "", False)

        For j = 0 To s.GetUpperBound(0)
            For i = 0 To s.GetUpperBound(1)
                sr1(j, i) = s(j, i)
            Next
        Next
        ' The new row always goes into the last row. Columns past the end of a keep the value set
        ' by initArray.
        For i = 0 To a.GetUpperBound(0)
            sr1(sr1.GetUpperBound(0), i) = a(i)
        Next
        Return sr1
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myIsEditable(ele As Element) As Boolean
        If ele Is Nothing Then Return False
        ' Outside worksharing every element counts as editable. Inside it, only an element owned
        ' by another user is refused.
        If Not ele.Document.IsWorkshared Then Return True
        If WorksharingUtils.GetCheckoutStatus(ele.Document, ele.Id) = CheckoutStatus.OwnedByOtherUser Then
            Return False
        End If
        Return True
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myIsItemeditable(e As Element) As String

        ' Returns Nothing when the element can be edited. It returns a message only when the
        ' element has an owner other than the current Revit user name.
        If Not e.Document.IsWorkshared Then Return Nothing
        Dim wti As WorksharingTooltipInfo = WorksharingUtils.GetWorksharingTooltipInfo(e.Document, e.Id)

        If wti IsNot Nothing AndAlso String.IsNullOrWhiteSpace(wti.Owner) = False Then
            If wti.Owner = MYactiveApp.app.Username Then
                Return Nothing
            Else
                Return (e.Name & ",is not editable. Currently Owned by " & wti.Owner)
            End If
        End If
        Return Nothing
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myWSElementInfo(e As Element) As String
        Dim Output As String = ""
        ' Unlike myIsItemeditable, this returns a readable text for non-workshared documents
        ' instead of Nothing.
        If Not e.Document.IsWorkshared Then Return "Worksets not enabled"
        Dim wti As WorksharingTooltipInfo = WorksharingUtils.GetWorksharingTooltipInfo(e.Document, e.Id)
        If wti Is Nothing Then Return Nothing
        Output = Output & "Creator:         " & wti.Creator & vbCrLf
        Output = Output & "Last Changed by: " & wti.LastChangedBy & vbCrLf
        ' The three lines are joined with vbCrLf, and there is no line break after the owner line.
        Output = Output & "Owned by:        " & wti.Owner
        Return Output
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myLastChar(value As String) As Char
        ' Comparing a String with Nothing in VB also treats "" as Nothing, so both null and empty
        ' input give "?".
        If value <> Nothing AndAlso value.Length >= 1 Then
            Return value(value.Length - 1)
        Else
            Return "?"c
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myLastsplit(str As String, Optional ByVal splitChar As String = ".") As String
        If str Is Nothing Then Return Nothing
        If str.Contains(splitChar) = False Then Return str
        ' CChar takes only the first character of splitChar, while the Contains test uses the
        ' whole string. Example: "a.b.c" gives "c".
        Dim splitArray() As String = str.Split(CChar(splitChar))
        Return splitArray(splitArray.GetUpperBound(0))
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myLineUsingZ(c As Curve, Z As Double) As Line
        If c Is Nothing Then Return Nothing
        Dim l As Line = TryCast(c, Line)
        If l IsNot Nothing Then
            Dim s0 As XYZ = l.GetEndPoint(0)
            Dim s1 As XYZ = l.GetEndPoint(1)
            ' Both endpoints keep their X and Y and take the new Z. A vertical line therefore
            ' collapses to a single point, which Line.CreateBound rejects.
            Return Line.CreateBound(
            New XYZ(s0.X, s0.Y, Z),
            New XYZ(s1.X, s1.Y, Z))
        Else
            ' For any curve other than a Line, the function shows the message and then returns
            ' Nothing.
            MsgBox("Only lines are supported")
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function mymatchchars(c As Char, chars() As Char) As Boolean
        ' The check is a linear, exact character comparison. An empty array gives False.
        For Each cx As Char In chars
            If c.Equals(cx) Then Return True
        Next
        Return False
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myMaxMin(m As MeshTriangle) As XYZ()
        ' Element 0 receives the lowest X, Y and Z among the triangle's three vertices and element
        ' 1 the highest, so the two form an axis-aligned box around the triangle.
        Dim mm(1) As XYZ
        Dim x As Double = m.Vertex(0).X
        Dim y As Double = m.Vertex(0).Y
        Dim z As Double = m.Vertex(0).Z
        Dim X1 As Double = x
        Dim Y1 As Double = y
        Dim Z1 As Double = z
        For cnt As Integer = 1 To 2
            x = Min(x, m.Vertex(cnt).X)
            y = Min(y, m.Vertex(cnt).Y)
            z = Min(z, m.Vertex(cnt).Z)
            X1 = Max(X1, m.Vertex(cnt).X)
            Y1 = Max(Y1, m.Vertex(cnt).Y)
            Z1 = Max(Z1, m.Vertex(cnt).Z)
        Next
        mm(0) = New XYZ(x, y, z)
        mm(1) = New XYZ(X1, Y1, Z1)
        Return mm
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myMidPoint(bb As BoundingBoxXYZ) As XYZ
        If bb Is Nothing Then Return Nothing
        Dim v0 As XYZ = bb.Min
        Dim v1 As XYZ = bb.Max
        ' The midpoint is in the box's own coordinates. Use mymidpointtransformed for model
        ' coordinates.
        Return (v0 + v1) / 2
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function mymidpointtransformed(bb As BoundingBoxXYZ) As XYZ
        Dim v0 As XYZ = bb.Min
        Dim v1 As XYZ = bb.Max
        ' The box's Transform is applied to the local midpoint, placing it in model coordinates.
        Return bb.Transform.OfPoint((v0 + v1) / 2)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myMultiReplace(ByVal val As String, ByVal frmV As String, ByVal toV As String, ByVal cnt As Integer) As String
        If String.IsNullOrWhiteSpace(val) Then Return val
        If val.Contains(frmV) = False Then Return val
        Dim ctr As Integer = 0
        Dim posStart As Integer = val.IndexOf(frmV)
        Do Until posStart < 0
            ctr += 1
            If ctr = cnt Then ' found it get it out
                'do the replace
                val = val.Substring(0, posStart) & toV & val.Substring(posStart + frmV.Length)
                ' The counter restarts after each replacement. The search resumes one character
                ' after the replaced spot, so a toV that contains frmV can be counted again.
                ctr = 0
                'posstart is the same
                posStart = val.IndexOf(frmV, posStart + 1)
            Else ' not this one so jump to next one
                posStart = val.IndexOf(frmV, posStart + 1)
            End If
        Loop
        Return val
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myName(e As Element) As String
        If e Is Nothing Then Return ""
        Return e.Name
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myPadAllNums(str As String, Optional padCnt As Integer = 16) As String
        If String.IsNullOrWhiteSpace(str) Then Return str

        Dim startPos As Integer = -1
        Dim endPos As Integer = -1
        Dim within As Boolean = False

        ' Each distinct digit run is kept once, keyed by its text and mapped to the version
        ' left-padded with zeros to padCnt.
        Dim numList As New SortedList(Of String, String)

        For cnt As Integer = 0 To str.Length - 1
            If IsNumber(str(cnt)) Then
                If within = True Then
                    endPos = cnt
                Else
                    startPos = cnt
                    endPos = cnt
                    within = True
                End If
            Else
                'we have a non-number
                If within = True Then
                    'we have just been in here
                    Dim snum As String = str.Substring(startPos, (endPos - startPos + 1))
                    Dim padnum As String = snum.PadLeft(padCnt, "0"c)
                    If numList.ContainsKey(snum) = False Then numList.Add(snum, padnum)
                    within = False
                End If
            End If
        Next
        ' A digit run that reaches the end of the string is closed here, since the loop only
        ' closes runs when it meets a non-digit.
        If within Then
            Dim snum As String = str.Substring(startPos)
            Dim padnum As String = snum.PadLeft(padCnt, "0"c)
            If numList.ContainsKey(snum) = False Then numList.Add(snum, padnum)
        End If
        'now run all the replaces
        For Each kvp In numList
            ' Example: "A1-B12" with padCnt 4. The run "1" pads only the standalone 1, because
            ' padWholeNum skips the 1 inside "12". The final result is "A0001-B0012".
            str = padWholeNum(str, kvp.Key, kvp.Value)
        Next
        Return str
    End Function

    ''' <summary>
    ''' Replaces only those occurrences of num that are whole digit runs, meaning they are not
    ''' bordered by another digit on either side.
    ''' </summary>
    Private Function padWholeNum(str As String, num As String, padded As String) As String
        Dim pos As Integer = str.IndexOf(num, StringComparison.Ordinal)
        Do While pos >= 0
            Dim endPos As Integer = pos + num.Length
            If (pos = 0 OrElse Not IsNumber(str(pos - 1))) AndAlso (endPos = str.Length OrElse Not IsNumber(str(endPos))) Then
                str = str.Substring(0, pos) & padded & str.Substring(endPos)
                ' The search continues after the inserted padded text, so the zeros just added are
                ' not rescanned.
                pos = str.IndexOf(num, pos + padded.Length, StringComparison.Ordinal)
            Else
                pos = str.IndexOf(num, pos + 1, StringComparison.Ordinal)
            End If
        Loop
        Return str
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myPadNum(str As String, Optional padCnt As Integer = 16) As String
        If String.IsNullOrWhiteSpace(str) Then Return str
        ' Padding is applied only when the string starts with a digit. String.Replace then pads
        ' every occurrence of the first number found.
        If IsNumber(str(0)) Then
            Dim FoundNum As String = findFirstNum(str, 1) ' part must return as number
            Return str.Replace(FoundNum, FoundNum.PadLeft(padCnt, "0"c))
        Else
            Return str
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myParameter(e As Element, ByVal strpar As String) As Parameter
        If e Is Nothing Then
            Return Nothing
        Else
            ' Looks up the parameter by name first. If nothing is found, it falls back to matching
            ' definition names among the ordered parameters.
            Dim parlst = CType(e.GetParameters(strpar), List(Of Parameter))
            If parlst Is Nothing OrElse parlst.Count = 0 Then
                parlst = e.GetOrderedParameters.Where(Function(x) x.Definition.Name = strpar).ToList
                If parlst Is Nothing Then Return Nothing
            End If
            If parlst.Count = 1 Then Return parlst.First
            If parlst.Count = 0 Then Return Nothing

            ' When several parameters share the name, the first one whose value, read through
            ' GetSetParVal, is not blank is preferred. If none qualify, the first parameter is
            ' returned.
            For Each par In parlst
                If String.IsNullOrWhiteSpace(GetSetParVal(e, par, "NotSet", False, Nothing, False, Nothing, False, 2, False, False)) = False Then
                    Return par
                End If
            Next
            Return parlst.First

        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myParVal(par As Parameter) As String
        If par Is Nothing Then Return Nothing
        Try
            Select Case par.StorageType
                Case StorageType.Double
                    ' Doubles are given in Revit's internal units, without formatting for display.
                    Return (par.AsDouble.ToString)
                Case StorageType.ElementId
                    Dim id As Integer = par.AsElementId.IntegerValue
                    ' A non-negative id gives the referenced element's name, or the number if the
                    ' element cannot be found. An id of -1 gives "", and ids below -1 come back as
                    ' the number.
                    If id > -1 Then
                        Dim e = par.Element.Document.GetElement(par.AsElementId)
                        If e Is Nothing Then
                            Return (id.ToString)
                        Else
                            Return e.Name
                        End If
                    ElseIf id = -1 Then '-1
                        Return ""
                    Else
                        Return par.AsElementId.IntegerValue.ToString
                    End If
                Case StorageType.Integer
                    ' Yes/No parameters come back as "TRUE" or "FALSE". Any other integer is
                    ' returned as its number.
                    If par.Definition.GetDataType = SpecTypeId.Boolean.YesNo Then
                        If par.AsInteger = 1 Then
                            Return "TRUE"
                        Else
                            Return "FALSE"
                        End If
                    Else
                        Return (par.AsInteger.ToString)
                    End If
                Case StorageType.String
                    Return (par.AsString)
                Case StorageType.None
                    Return (par.AsValueString)
                Case Else
                    Return (par.AsString)
            End Select
        Catch ex As Exception
            ' Any exception while reading the value yields Nothing.
            Return Nothing
        End Try

    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myPerformStep(pb As ProgressBar) As Boolean
        If pb.Value = pb.Maximum Then
            ' When the bar is full, it jumps back to the middle of its range so it keeps moving.
            ' For example, with a range of 0 to 100 it goes to 50.
            pb.Value = (pb.Maximum + pb.Minimum) / 2
        Else
            pb.PerformStep()
        End If
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myPhase(elem As Element, Optional setToPhase As Phase = Nothing, Optional ByRef updated As Boolean = False) As Phase

        ' Without setToPhase, this reads the phase. PHASE_CREATED is tried first, then ROOM_PHASE
        ' for rooms and VIEW_PHASE for views. Any exception gives Nothing.
        If setToPhase Is Nothing Then
            Try
                Dim phCreated As Parameter = elem.Parameter(BuiltInParameter.PHASE_CREATED)
                Dim curPhNo As String = phCreated?.AsValueString
                Dim curPh As Phase = If(phCreated Is Nothing, Nothing, TryCast(myGetElement(phCreated.AsElementId, elem.Document), Phase))
                If curPh IsNot Nothing Then Return curPh
                If TypeOf elem Is Room Then
                    Return TryCast(myGetElement(elem.Parameter(BuiltInParameter.ROOM_PHASE).AsElementId, elem.Document), Phase)
                ElseIf TypeOf elem Is Autodesk.Revit.DB.View Then
                    Dim par As Parameter = elem.Parameter(BuiltInParameter.VIEW_PHASE)
                    If par Is Nothing Then Return Nothing
                    Return TryCast(myGetElement(par.AsElementId, elem.Document), Phase)
                End If
            Catch ex As Exception
            End Try
        Else

            ' A transaction is started only if the document is not already modifiable, which lets
            ' callers invoke this inside their own transaction.
            Dim tr As New Transaction(elem.Document, "Change Phase")
            Try
                Dim phCreated As Parameter = elem.Parameter(BuiltInParameter.PHASE_CREATED)
                Dim curPhNo As String = phCreated?.AsValueString
                Dim curPh As Phase = If(phCreated Is Nothing, Nothing, TryCast(myGetElement(phCreated.AsElementId, elem.Document), Phase))
                If curPh IsNot Nothing Then
                    If setToPhase.Id <> curPh.Id Then
                        If elem.Document.IsModifiable = False Then tr.Start()
                        elem.Parameter(BuiltInParameter.PHASE_CREATED).Set(setToPhase.Id)
                        ' updated becomes True only when the stored phase actually differed from
                        ' setToPhase.
                        updated = True
                    End If
                ElseIf TypeOf elem Is Room Then
                    If elem.Parameter(BuiltInParameter.ROOM_PHASE).AsElementId <> setToPhase.Id Then
                        If elem.Document.IsModifiable = False Then tr.Start()
                        elem.Parameter(BuiltInParameter.ROOM_PHASE).Set(setToPhase.Id)
                        updated = True
                    End If
                ElseIf TypeOf elem Is Autodesk.Revit.DB.View Then
                    If elem.Parameter(BuiltInParameter.VIEW_PHASE).AsElementId <> setToPhase.Id Then
                        If elem.Document.IsModifiable = False Then tr.Start()
                        elem.Parameter(BuiltInParameter.VIEW_PHASE).Set(setToPhase.Id)
                        updated = True
                    End If
                End If
            Catch ex As Exception
                ' On failure, only a transaction started here is rolled back, and updated is
                ' reset.
                If tr.GetStatus = TransactionStatus.Started Then tr.RollBack()
                updated = False
            End Try


            If tr.GetStatus = TransactionStatus.Started Then tr.Commit()
            ' After committing any transaction started here, the phase is read back through the
            ' getter branch, so the caller sees the stored value.
            Return myPhase(elem)
        End If

    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myPointsNearby(ptsA As List(Of XYZ), pt As XYZ, eps As Double, Optional ignoreBelowDist As Double = 0.01) As List(Of XYZ)
        Dim newlst As New List(Of XYZ)
        For Each ptx In ptsA
            ' A point is kept when nearlyequals holds at eps for both X and Y but fails at
            ' ignoreBelowDist for both X and Y. Z is not compared.
            If ZentaDex.nearlyequals(ptx.X, pt.X, eps) AndAlso ZentaDex.nearlyequals(ptx.Y, pt.Y, eps) _
                AndAlso ZentaDex.nearlyequals(ptx.X, pt.X, ignoreBelowDist) = False AndAlso ZentaDex.nearlyequals(ptx.Y, pt.Y, ignoreBelowDist) = False Then
                newlst.Add(ptx)
            End If
        Next
        Return newlst
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myProjectOffset(doc As Document) As Double
        If doc Is Nothing Then Return 0
        ' Returns the elevation of the active project location's position at the internal origin.
        ' A null document gives 0.
        Return doc.ActiveProjectLocation.GetProjectPosition(XYZ.Zero).Elevation
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function myPtAsAxis(pt As XYZ) As Line
        ' A null point is replaced by the origin before the 10-unit vertical line is built.
        If pt Is Nothing Then pt = New XYZ(0, 0, 0)
        ' The top end sits at pt.Z + 10, so the axis always points up.
        Return Line.CreateBound(pt, New XYZ(pt.X, pt.Y, pt.Z + 10))
    End Function

End Module
