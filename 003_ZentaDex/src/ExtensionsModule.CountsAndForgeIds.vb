' Extension helpers for a Revit add-in. They resolve picked references, including references into
' linked models, and keep per-name counts in a list of uniqueWallClass. They also supply small
' string, array and geometry utilities, read the rules of a view filter, and turn ForgeTypeId
' values into labels, catalog strings and older text or integer unit codes. The functions hold no
' shared state and can be called in any order. myGetCounts builds on myFixedLength, forgeTest
' relies on myGetForgeName, and myForgeasOldInteger and myIntegerAsForgeTypeId read the same code
' table in opposite directions.
Imports Autodesk.Revit.DB

Partial Friend Module ExtensionsModule


    <Runtime.CompilerServices.Extension()>
    Public Function myGetLinkInstance(ref As Reference) As RevitLinkInstance
        If ref Is Nothing Then Return Nothing
        ' A LinkedElementId other than -1 means the reference points into a linked model. In that
        ' case its ElementId is the link instance in the host document, so that host element is
        ' cast to RevitLinkInstance. For a plain host reference the result is Nothing.
        If Not ref.LinkedElementId.IntegerValue = -1 Then
            myGetLinkInstance = TryCast(ref.ElementId.myGetElement(Nothing), RevitLinkInstance)
        Else
            Return Nothing
        End If
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function myGetElement(ref As Reference, Optional ByRef linkedDoc As Document = Nothing) As Element

        If ref Is Nothing Then Return Nothing
        ' For a linked reference, ElementId names the link instance in the host and
        ' LinkedElementId names the element inside the linked document. That document is handed
        ' back through the ByRef linkedDoc so the caller can keep working in it. Host references
        ' leave linkedDoc as passed.
        If Not ref.LinkedElementId.Equals(ElementId.InvalidElementId) Then
            Dim link_instance As RevitLinkInstance = TryCast(ref.ElementId.myGetElement(Nothing), RevitLinkInstance)
            linkedDoc = link_instance.GetLinkDocument
            Return ref.LinkedElementId.myGetElement(linkedDoc)
        Else
            Return ref.ElementId.myGetElement(Nothing)
        End If

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function myContains(wl As List(Of uniqueWallClass), name As String) As Boolean
        ' Matching is by exact Name, so two entries with different walls but the same name count
        ' as one. A null or empty list answers False.
        If wl Is Nothing OrElse wl.Count = 0 Then Return False
        For Each uw As uniqueWallClass In wl
            If uw.Name = name Then Return True
        Next
        Return False
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function myAddCnt(wl As List(Of uniqueWallClass), name As String) As Integer
        If wl Is Nothing OrElse wl.Count = 0 Then Return 0
        ' Only the first entry whose Name matches is incremented, and the new count is returned. A
        ' result of 0 means no entry matched, so the caller must add the entry itself.
        For Each uw As uniqueWallClass In wl
            If uw.Name = name Then
                uw.Count += 1
                Return uw.Count
            End If
        Next
        Return 0
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function myGetCnt(wl As List(Of uniqueWallClass), w As Wall) As Integer
        If wl Is Nothing OrElse wl.Count = 0 Then Return 0
        For Each uw As uniqueWallClass In wl
            ' This lookup matches by wall element Id, not by name, so it finds the entry that was
            ' stored with this exact wall.
            If uw.Wall.Id.Equals(w.Id) Then Return uw.Count
        Next
        Return 0
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function myGetWalls(wl As List(Of uniqueWallClass)) As List(Of Wall)
        ' An empty or null list gives Nothing rather than an empty list, so callers must test for
        ' Nothing before iterating. The same holds for myGetWallRefs and myGetCounts.
        If wl Is Nothing OrElse wl.Count = 0 Then Return Nothing
        Dim retlistWall As New List(Of Wall)

        For Each uw As uniqueWallClass In wl
            retlistWall.Add(uw.Wall)
        Next
        Return retlistWall
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function myGetWallRefs(wl As List(Of uniqueWallClass)) As List(Of Reference)
        If wl Is Nothing OrElse wl.Count = 0 Then Return Nothing
        Dim retlistWall As New List(Of Reference)

        For Each uw As uniqueWallClass In wl
            retlistWall.Add(uw.Ref)
        Next
        Return retlistWall
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function myGetCounts(wl As List(Of uniqueWallClass)) As String
        If wl Is Nothing OrElse wl.Count = 0 Then Return Nothing
        Dim retlistWall As New List(Of Wall)
        Dim Retstring As String = ""
        For Each uw As uniqueWallClass In wl
            ' Each entry becomes one CRLF-terminated line, with the count right-aligned to three
            ' characters. For example, a count of 7 named Basic gives "  7 - Basic".
            Retstring += myFixedLength(uw.Count, 3) & " - " & uw.Name & vbCrLf
        Next
        Return Retstring
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function myFixedLength(ByVal val As Integer, ByVal length As Integer, Optional ByVal spacer As String = " ") As String
        ' PadLeft only widens, never truncates: val 7 with length 3 gives "  7", but 1234 with
        ' length 3 stays "1234". Only the first character of spacer is used as the pad.
        Return val.ToString().PadLeft(length, CChar(spacer))
    End Function

    ' loop thru the string array..add new value..sort array return array
    <System.Runtime.CompilerServices.Extension()>
    Public Function myAddValue(s As String(), val As String, Optional sortVals As Boolean = True, Optional insertBefore As Boolean = False, Optional insertAt As Integer = -1) As String()
        ' A null array yields a one-element array holding val, and the sorting options are not
        ' applied.
        If s Is Nothing Then Return New List(Of String) From {val}.ToArray
        Dim s2 As List(Of String) = s.ToList
        ' A value that is already present is not inserted again, but the list can still be sorted
        ' below.
        If Not s2.Contains(val) Then
            ' An explicit insertAt, or insertBefore, turns sorting off so the chosen position
            ' survives. For example, {"b","a"} with "c" appended and sorting on becomes
            ' {"a","b","c"}, while insertBefore gives {"c","b","a"}.
            If insertAt <> -1 Then
                s2.Insert(insertAt, val)
                sortVals = False
            Else
                If insertBefore Then
                    s2.Insert(0, val)
                    sortVals = False
                Else
                    s2.Add(val)
                End If
            End If

        End If
        If sortVals Then s2.Sort()
        Return s2.ToArray
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function myOrderBB(bb As BoundingBoxXYZ) As BoundingBoxXYZ
        ' Each axis is ordered on its own, so a box with Min (5,0,2) and Max (1,3,1) becomes Low
        ' (1,0,1) and High (5,3,2). The result is a new box that takes only Min and Max from the
        ' input.
        Dim Low As New XYZ(Math.Min(bb.Min.X, bb.Max.X), Math.Min(bb.Min.Y, bb.Max.Y), Math.Min(bb.Min.Z, bb.Max.Z))
        Dim High As New XYZ(Math.Max(bb.Min.X, bb.Max.X), Math.Max(bb.Min.Y, bb.Max.Y), Math.Max(bb.Min.Z, bb.Max.Z))
        bb = New BoundingBoxXYZ() With {.Min = Low, .Max = High}
        Return bb
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function myMedian(xyzList As List(Of XYZ)) As XYZ
        Dim x As New List(Of Double)
        Dim y As New List(Of Double)
        Dim z As New List(Of Double)
        For Each Value As XYZ In xyzList
            x.Add(Value.X)
            y.Add(Value.Y)
            z.Add(Value.Z)
        Next Value
        ' The three coordinate lists are sorted separately. The returned point is therefore a
        ' per-axis median and need not be one of the input points.
        x.Sort()
        y.Sort()
        z.Sort()
        ' With an even count, integer division picks the upper middle element: sorted values
        ' 1,2,3,4 give index 2, so 3. An empty list has no index 0, so at least one point is
        ' required.
        Dim medianElement As Integer = x.Count \ 2
        Dim MedianX = x(medianElement)
        Dim MedianY = y(medianElement)
        Dim MedianZ = z(medianElement)
        Return New XYZ(MedianX, MedianY, MedianZ)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function mySettoNumber(str As String) As String
        ' Blank or non-numeric input becomes "0". Numeric input is returned unchanged, so "3.5"
        ' stays "3.5".
        If String.IsNullOrWhiteSpace(str) Then
            Return "0"
        End If
        Dim numeric As Boolean = IsNumeric(str)
        If numeric Then Return str
        Return "0"
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function myRotateTag(ByRef spet As SpatialElementTag, tagRotation As Utils.tagRot) As Boolean

        ' Only the Vertical choice does anything: the tag rotation parameter is set to 1 when it
        ' is writable. True reports that the value was set. Setting a parameter needs an open
        ' Revit transaction.
        If tagRotation = Utils.tagRot.Vertical Then
            If spet.Parameter((BuiltInParameter.TAG_ROTATION_PARAM)).IsReadOnly = False Then
                spet.Parameter((BuiltInParameter.TAG_ROTATION_PARAM)).Set(1)
                Return True
            Else
                Return False
            End If
        Else
            Return False

        End If

    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function myRotateTag(ByRef spet As IndependentTag, tagRotation As Utils.tagRot) As Boolean

        ' Same rule as the SpatialElementTag overload, applied to an IndependentTag.
        If tagRotation = Utils.tagRot.Vertical Then
            If spet.Parameter((BuiltInParameter.TAG_ROTATION_PARAM)).IsReadOnly = False Then
                spet.Parameter((BuiltInParameter.TAG_ROTATION_PARAM)).Set(1)
                Return True
            End If
        End If

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function myGetRules(pfe As ParameterFilterElement, Optional ByRef returnElementParFilter As ElementParameterFilter = Nothing, Optional ByRef retCats As String = Nothing) As List(Of FilterRule)

        Dim mycatlist As List(Of ElementId) = pfe.GetCategories
        ' Category names are appended to whatever retCats already holds, each followed by "+", and
        ' the trailing "+" is then trimmed. Categories that getCatbyID cannot resolve are skipped.
        For Each cat As ElementId In mycatlist
            Dim ElementCategory As Category = Utils.getCatbyID(cat.IntegerValue, Nothing)
            If Not ElementCategory Is Nothing Then

                retCats = retCats & ElementCategory.Name & "+"
            End If
        Next
        retCats = trimEnd(retCats, "+")
        Dim myfilter As ElementFilter = pfe.GetElementFilter
        If myfilter Is Nothing Then
            Return Nothing
        Else
            ' A logical AND/OR filter is unpacked into its child filters. Any other filter is
            ' treated as a single child.
            Dim myLogicalFilter As ElementLogicalFilter = TryCast(myfilter, ElementLogicalFilter)
            Dim elementFilters As New List(Of ElementFilter)
            If myLogicalFilter Is Nothing Then
                Dim myElementFilter As ElementFilter = pfe.GetElementFilter
                elementFilters.Add(myElementFilter)
            Else
                elementFilters = myLogicalFilter.GetFilters
            End If

            ' Only a single child filter is handled. With more than one, the user is told and
            ' Nothing is returned.
            If elementFilters.Count > 1 Then
                MsgBox("Multiple AND/OR filters is not supported. Ensure you have a single Filter statement.")
                Return Nothing
            End If
            For Each ef As ElementFilter In elementFilters
                ' The lone child must be an ElementParameterFilter. It is handed back through
                ' returnElementParFilter and its rules are returned. The loop never reaches a
                ' second pass.
                Dim elefilter As ElementParameterFilter = TryCast(ef, ElementParameterFilter)
                returnElementParFilter = elefilter
                If elefilter Is Nothing Then MsgBox("Filter applied to this view is NOT an Element Parameter Filter.") : Return Nothing
                Return elefilter.GetRules()

            Next
            ' Reached only when the logical filter has no children.
            Return Nothing
        End If
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function forgeTest(ByVal s As String)
        ' The report always goes to this fixed path. The old file is deleted first so that the
        ' sections below start a fresh file.
        Dim f As String = "c:\temp\fid.txt"
        IO.File.Delete(f)

        'get labels for all disciplines
        Dim dis As List(Of ForgeTypeId) = UnitUtils.GetAllDisciplines.ToList
        Dim retstring As String = ""

        ' Each line pairs the identifier form and the user label from myGetForgeName, joined by "
        ' : ". The same pattern repeats for every section that follows.
        For Each fid As ForgeTypeId In dis
            retstring += myGetForgeName(fid) & " : " & myGetForgeName(fid, True) & vbCrLf
        Next
        Utils.writelog("Disciplines" & vbCrLf & retstring, f, False, False, False, False, False, False)
        'get labels for all MeasurableSpecs
        Dim measspecs As List(Of ForgeTypeId) = UnitUtils.GetAllMeasurableSpecs.ToList
        retstring = ""

        For Each fid As ForgeTypeId In measspecs
            retstring += myGetForgeName(fid) & " : " & myGetForgeName(fid, True) & vbCrLf
        Next
        Utils.writelog("MeasSpecs" & vbCrLf & retstring, f, False, False, False, False, False, False)
        'get labels for all measurableunits
        Dim units As List(Of ForgeTypeId) = UnitUtils.GetAllUnits.ToList
        retstring = ""

        For Each fid As ForgeTypeId In units
            retstring += myGetForgeName(fid) & " : " & myGetForgeName(fid, True) & vbCrLf
        Next
        Utils.writelog("Units" & vbCrLf & retstring, f, False, False, False, False, False, False)

        'get labels for all parametergroups
        Dim groups As List(Of ForgeTypeId) = ParameterUtils.GetAllBuiltInGroups.ToList
        retstring = ""

        For Each fid As ForgeTypeId In groups
            retstring += myGetForgeName(fid) & " : " & myGetForgeName(fid, True) & vbCrLf
        Next
        Utils.writelog("Groups" & vbCrLf & retstring, f, False, False, False, False, False, False)

        'get labels for all parameters
        Dim parms As List(Of ForgeTypeId) = ParameterUtils.GetAllBuiltInParameters.ToList
        retstring = ""

        For Each fid As ForgeTypeId In parms
            retstring += myGetForgeName(fid) & " : " & myGetForgeName(fid, True) & vbCrLf
        Next
        Utils.writelog("Parameters" & vbCrLf & retstring, f, False, False, False, False, False, False)

        'get all specs not needed..here for completness
        Dim specs As List(Of ForgeTypeId) = SpecUtils.GetAllSpecs.ToList
        retstring = ""

        For Each fid As ForgeTypeId In specs
            retstring += myGetForgeName(fid) & " : " & myGetForgeName(fid, True) & vbCrLf
        Next
        Utils.writelog("All Specs" & vbCrLf & retstring, f, False, False, False, False, False, False)
        ' After all six sections are written, the file is opened for viewing. The function returns
        ' Nothing.
        Utils.ArNotepad(f)
        Return Nothing
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function myCrvArrayasCrvLoop(ca As CurveArray) As List(Of CurveLoop)
        Dim retList As New List(Of CurveLoop)
        ' A null array gives an empty list, not Nothing.
        If ca Is Nothing Then Return retList

        Dim CurveList As New List(Of Curve)

        For Each crv As Curve In ca
            CurveList.Add(crv)
        Next

        ' Every curve in the array goes into one CurveLoop, so the list returned always holds a
        ' single loop, whatever the array contains.
        Dim crvLoop As CurveLoop = CurveLoop.Create(CurveList)

        retList.Add(crvLoop)
        Return retList

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function myGetForgeName(fid As ForgeTypeId, Optional ByVal asUser As Boolean = False) As String
        ' The checks run in a fixed order: built-in parameter, built-in group, discipline, symbol,
        ' unit, then measurable spec. The first kind that matches decides both forms. asUser
        ' selects the localized label; otherwise the identifier string is returned.
        If ParameterUtils.IsBuiltInParameter(fid) Then
            Dim UserType As String = LabelUtils.GetLabelForBuiltInParameter(fid)
            Dim testStringType As String = fid.TypeId
            If asUser Then Return UserType Else Return testStringType
        ElseIf ParameterUtils.IsBuiltInGroup(fid) Then
            Dim UserType As String = LabelUtils.GetLabelForGroup(fid)
            Dim testStringType As String = fid.TypeId
            If asUser Then Return UserType Else Return testStringType
        Else

            'Disciplines
            Dim Disciplines As List(Of ForgeTypeId) = UnitUtils.GetAllDisciplines.ToList
            ' Disciplines have no Is test here, so the id is compared against the full discipline
            ' list.
            For Each ftID As ForgeTypeId In Disciplines
                If ftID = fid Then
                    Dim UserType As String = LabelUtils.GetLabelForDiscipline(fid)
                    Dim testStringType As String = fid.TypeId
                    If asUser Then Return UserType Else Return testStringType
                End If
            Next

            ' For units and specs, the non-user form is the type catalog string, not
            ' fid.TypeId. Symbols use fid.TypeId.
            If UnitUtils.IsSymbol(fid) Then
                Dim UserType As String = LabelUtils.GetLabelForSymbol(fid)
                Dim testStringType As String = fid.TypeId
                If asUser Then Return UserType Else Return testStringType

            ElseIf UnitUtils.IsUnit(fid) Then
                Dim UserType As String = LabelUtils.GetLabelForUnit(fid)
                Dim testStringType As String = UnitUtils.GetTypeCatalogStringForUnit(fid)
                If asUser Then Return UserType Else Return testStringType

            ElseIf UnitUtils.IsMeasurableSpec(fid) Then
                Dim UserType As String = LabelUtils.GetLabelForSpec(fid)
                Dim testStringType As String = UnitUtils.GetTypeCatalogStringForSpec(fid)
                If asUser Then
                    Return UserType
                Else
                    Return testStringType
                End If
            ElseIf UnitUtils.IsUnit(fid) Then
                Dim UserType As String = LabelUtils.GetLabelForUnit(fid)
                Dim testStringType As String = UnitUtils.GetTypeCatalogStringForUnit(fid)
                If asUser Then Return UserType Else Return testStringType
            ElseIf UnitUtils.IsSymbol(fid) Then
                Dim UserType As String = LabelUtils.GetLabelForSymbol(fid)
                Dim testStringType As String = fid.TypeId
                If asUser Then Return UserType Else Return testStringType
            Else
                'just return the typid string as the user cant do much
                If asUser Then Return LabelUtils.GetLabelForSpec(fid)
                Return fid.TypeId
            End If
        End If
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function myGetCatalogLabel(fid As ForgeTypeId) As String
        ' Measurable specs and units give their catalog strings, symbols give "Not Known", and
        ' anything else, including Nothing, gives an empty string.
        If fid Is Nothing Then Return ""
        If UnitUtils.IsMeasurableSpec(fid) Then
            Return UnitUtils.GetTypeCatalogStringForSpec(fid)
        ElseIf UnitUtils.IsUnit(fid) Then
            Return UnitUtils.GetTypeCatalogStringForUnit(fid)
        ElseIf UnitUtils.IsSymbol(fid) Then
            Return "Not Known"
        Else
            Return ""
        End If
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function myForgeasOldString(fid As ForgeTypeId) As String
        ' Nothing defaults to "MILLIMETERS". Both Meters and MetersCentimeters map to "METERS".
        ' Unlisted units fall through to their TypeId string.
        If fid Is Nothing Then Return "MILLIMETERS"
        Select Case fid
            Case UnitTypeId.Millimeters
                Return "MILLIMETERS"
            Case UnitTypeId.Feet
                Return "FEET"
            Case UnitTypeId.Inches
                Return "INCHES"
            Case UnitTypeId.MetersCentimeters
                Return "METERS"
            Case UnitTypeId.Centimeters
                Return "CENTIMETERS"
            Case UnitTypeId.Meters
                Return "METERS"
            Case Else
                Return fid.TypeId
        End Select

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function myForgeasOldInteger(fid As ForgeTypeId) As String
        If fid IsNot Nothing Then
            ' These codes mirror myIntegerAsForgeTypeId: Millimeters gives "2", and 2 maps back to
            ' Millimeters. The reverse is not exact for unknown values, which become "0" here and
            ' so read back as Meters. The code is returned as a string.
            Select Case fid
                Case UnitTypeId.Meters
                    Return "0"
                Case UnitTypeId.Centimeters
                    Return "1"
                Case UnitTypeId.Millimeters

                    Return "2"
                Case UnitTypeId.Feet
                    Return "3"
                Case UnitTypeId.FeetFractionalInches
                    Return "4"
                Case UnitTypeId.Inches
                    Return "6"
                Case UnitTypeId.MetersCentimeters
                    Return "9"
                Case UnitTypeId.Currency
                    Return "175"

                Case Else
                    Return "0"
            End Select
        Else
            Return "0"
        End If

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function myIntegerAsForgeTypeId(val As Integer) As ForgeTypeId
        ' Codes 5, 7, 8 and any other unlisted value fall back to Millimeters. That differs from
        ' the Meters that an unknown unit round-trips to through myForgeasOldInteger.
        Select Case val
            Case 0
                Return UnitTypeId.Meters
            Case 1
                Return UnitTypeId.Centimeters
            Case 2
                Return UnitTypeId.Millimeters
            Case 3
                Return UnitTypeId.Feet
            Case 4
                Return UnitTypeId.FeetFractionalInches
            Case 6
                Return UnitTypeId.Inches
            Case 9
                Return UnitTypeId.MetersCentimeters
            Case 175
                Return UnitTypeId.Currency

            Case Else
                Return UnitTypeId.Millimeters
        End Select

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function myAsString(sf As ScheduleFilter) As String
        If sf Is Nothing Then Return ""
        ' Starts with the filter type name, then appends a type tag and value for each value kind
        ' the filter reports. A string filter might give "Equal,String,Level 1".
        Dim mystring As String = sf.FilterType.ToString
        If sf.IsDoubleValue Then mystring += ",Double," & CType(sf.GetDoubleValue, String)
        If sf.IsElementIdValue Then mystring += ",ElementID," & sf.GetElementIdValue.ToString
        If sf.IsIntegerValue Then mystring += ",Integer," & sf.GetIntegerValue.ToString
        If sf.IsStringValue Then mystring += ",String," & sf.GetStringValue
        Return mystring
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function myAsString(sf As ScheduleSortGroupField) As String
        If sf Is Nothing Then Return ""
        Dim mystring As String = "Show Blank Line, Show Footer, Show Footer Count, Show Footer Title, Show Header, Sort Order}"
        ' The flags follow the order of the names in the header text above, then the sort order.
        ' The two strings are concatenated without a separator.
        Dim mystring2 As String = myasyesno(sf.ShowBlankLine) & "," & myasyesno(sf.ShowFooter) & "," & myasyesno(sf.ShowFooterCount) & "," & myasyesno(sf.ShowFooterTitle) & "," & myasyesno(sf.ShowHeader) & "," & sf.SortOrder.ToString
        Return mystring & mystring2

    End Function

    Public Function myContainsOldName(mySPList As List(Of mySPConf), oldName As String) As Boolean
        ' Blank names never match. Otherwise Equals is an ordinal, case-sensitive comparison and
        ' the first match wins. myGetNewName uses the same rule and returns "" when nothing
        ' matches.
        If String.IsNullOrWhiteSpace(oldName) Then Return False
        For Each mySPc As mySPConf In mySPList
            If mySPc.oldName.Equals(oldName) Then Return True
        Next
        Return False
    End Function

    Public Function myGetNewName(mySPList As List(Of mySPConf), oldName As String) As String
        If String.IsNullOrWhiteSpace(oldName) Then Return ""
        For Each mySPc As mySPConf In mySPList
            If mySPc.oldName.Equals(oldName) Then Return mySPc.newName
        Next
        Return ""
    End Function

End Module
