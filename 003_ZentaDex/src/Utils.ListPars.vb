' Reads Revit document content and turns it into text or lists: fill patterns, line patterns,
' material names, element ids, and above all the parameters of elements and element types.
' ListPars and ListParsforCSV work in two passes. The first pass filters a ParameterSet into a
' SortedList keyed by name, id and value, so the output is ordered and distinct. The second pass
' formats each parameter by its storage type and passes the joined text to sortList. The array
' overload of ListPars fills an element-by-parameter grid instead. When no document is given,
' methods fall back to MYactiveDoc.doc, and the separators passed in must match what callers split
' on.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.ExtensibleStorage

Partial Public Class Utils

    ''' <summary>
    ''' Collects every FillPatternElement in the document and writes one line per element with eight
    ''' fields, each passed through wrap with a comma argument.
    ''' </summary>
    Public Shared Function listFillPatterns(doc As Document) As String
        Dim fltrClass As New ElementClassFilter(GetType(FillPatternElement))
        Dim FPcol As New FilteredElementCollector(doc)
        FPcol.WherePasses(fltrClass)
        Dim FPlst As ICollection(Of Element) = FPcol.ToElements
        Dim FP As FillPatternElement
        Dim retStr As String
        For Each FP In FPlst
            ' Field order is element name, pattern name, grid count, solid flag, host orientation,
            ' length per area, lines per length, strokes per area; only the last field is followed
            ' by CrLf.
            retStr &= wrap(FP.Name, True, False, ",")
            Dim fillpat As FillPattern = FP.GetFillPattern
            retStr &= wrap(fillpat.Name.ToString, True, False, ",")
            retStr &= wrap(fillpat.GridCount.ToString, True, False, ",")
            retStr &= wrap(fillpat.IsSolidFill.ToString, True, False, ",")
            retStr &= wrap(fillpat.HostOrientation.ToString, True, False, ",")
            retStr &= wrap(fillpat.LengthPerArea.ToString, True, False, ",")
            retStr &= wrap(fillpat.LinesPerLength.ToString, True, False, ",")
            retStr &= wrap(fillpat.StrokesPerArea.ToString, True, False, ",") & vbCrLf
        Next
        ' retStr starts as Nothing, so a document with no fill patterns returns Nothing rather
        ' than an empty string.
        Return retStr
    End Function
    ''' <summary>
    ''' Collects every LinePatternElement and appends two wrapped fields per element, the element
    ''' name and its LinePattern name, with no line break added between elements.
    ''' </summary>
    Public Shared Function listLinePatterns(doc As Document) As String
        Dim fltrClass As New ElementClassFilter(GetType(LinePatternElement))
        Dim FPcol As New FilteredElementCollector(doc)
        FPcol.WherePasses(fltrClass)
        Dim FPlst As ICollection(Of Element) = FPcol.ToElements
        Dim LP As LinePatternElement
        Dim retStr As String
        For Each LP In FPlst
            retStr &= wrap(LP.Name, True, False, ",")
            Dim LP2 As LinePattern = LP.GetLinePattern
            retStr &= wrap(LP2.Name.ToString, True, False, ",")
        Next
        Return retStr
    End Function
    ''' <summary>
    ''' Joins material names with CrLf and lets sortList order them using ":" as the separator
    ''' argument; the result comes back untyped as Object.
    ''' </summary>
    Public Shared Function listMatNamesSorted(ByRef doc As Document, MatSet As List(Of Material))
        Dim MatSetList As String = ""
        For Each Mat As Material In MatSet
            MatSetList &= Mat.Name() & vbCrLf
        Next
        Return (sortList(MatSetList, vbCrLf, False, ":"))
    End Function
    ''' <summary>
    ''' Maps elements to their ids in input order, using the function name as the result variable,
    ''' so an empty input gives an empty list.
    ''' </summary>
    Public Shared Function listofElementstoListofID(le As List(Of Element)) As List(Of ElementId)
        listofElementstoListofID = New List(Of ElementId)
        For Each e1 In le
            listofElementstoListofID.Add(e1.Id)
        Next
    End Function

    ''' <summary>
    ''' Returns the first parameter whose value matches srchVal, as "name : value", using
    ''' findRequestHandler.compareStrings for the comparison; returns Nothing when nothing matches.
    ''' </summary>
    Public Shared Function findParValue(paras As ParameterSet, srchVal As String, Optional ignCase As Boolean = False, Optional specPar As String = "", Optional e As Element = Nothing) As String
        Dim p As Parameter
        Dim lst As SortedList(Of String, Parameter)
        lst = New SortedList(Of String, Parameter)
        ' When specPar is given, paras is ignored and only that one parameter of e is read through
        ' GetSetParVal, so e must be supplied in this mode.
        If Not String.IsNullOrWhiteSpace(specPar) Then
            Dim testVal = GetSetParVal(e, specPar, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            If ignCase Then
                ' Case-insensitive matching lowers both sides before comparing, for example "WALL"
                ' and "wall" both become "wall".
                If findRequestHandler.compareStrings(testVal.ToLower, srchVal.ToLower) Then
                    Return specPar & " : " & testVal
                End If
            Else
                If findRequestHandler.compareStrings(testVal, srchVal) Then
                    Return specPar & " : " & testVal
                End If
            End If
        Else
            ' Parameters are tried in ParameterSet order and blank values are skipped, so when
            ' several match, the first one enumerated wins.
            For Each p In paras
                Dim thisVal As String = myParVal(p)
                If Not String.IsNullOrWhiteSpace(thisVal) Then
                    If ignCase Then
                        If findRequestHandler.compareStrings(thisVal.ToLower, srchVal.ToLower) Then
                            Return p.Definition.Name & " : " & thisVal
                        End If
                    Else
                        If findRequestHandler.compareStrings(thisVal, srchVal) Then
                            Return p.Definition.Name & " : " & thisVal
                        End If
                    End If
                End If
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Read all available parameters of an element or elementtype , optionally filter by writable only and return as a sorted string or as SortedList(par name,par value).
    ''' </summary>
    ''' <param name="paras">The parurmeterset coming from the element or elementtype to be processed</param>
    ''' <param name="Prefix">Text placed in front of each parameter name</param>
    ''' <param name="Detailed">Set to True for additional info about the parameter, eg Name:param value, readonly state and optionally the builtin name</param>
    ''' <param name="ComSep">Set to True to create a string of comma separated vaues</param>
    ''' <param name="MustBeWritable">Set to True to only list writable parameters</param>
    ''' <param name="e">The element owner of the parameter. Normally set to null</param>
    ''' <param name="commaChar">Set to the listseparator used for the output. Usually a comma ","</param>
    ''' <param name="ignoreBuiltinPars">Set to True. Builtin parameters will be then ignored and not exported</param>
    ''' <param name="lineSplit">Set to CrLf</param>
    ''' <returns>A sorted string of the parameters, or a SortedList(par name,par value) when asSortedList is True</returns>
    Public Shared Function ListPars(ByVal paras As ParameterSet,
                                      Optional ByVal Prefix As String = "",
                                      Optional ByVal Detailed As Boolean = False,
                                      Optional ByVal ComSep As Boolean = False,
                                      Optional ByVal MustBeWritable As Boolean = False,
                                      Optional ByVal e As Element = Nothing,
                                      Optional ByVal commaChar As String = ",",
                                      Optional ByVal ignoreBuiltinPars As Boolean = False,
                                      Optional ByVal lineSplit As String = vbCrLf,
                                      Optional asSortedList As Boolean = False,
                                      Optional ByVal localDoc As Document = Nothing,
                                      Optional ByVal builtinNames As Boolean = False) As Object
        ' localDoc is used only to resolve element names for ElementId values in the detailed
        ' output.
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        'Line split has to be in sync with calling function!!
        Dim retStr As String = ""
        ' In comma-separated mode every entry is joined with commaChar instead of a line break, so
        ' the whole set ends up on a single row.
        If ComSep Then lineSplit = commaChar


        Dim p As Parameter
        Dim par As String
        Dim val As String
        Dim wrVal As String
        Dim parList As New SortedList(Of String, String)
        Dim tSta As String = ""
        Dim lst As SortedList(Of String, Parameter)
        'Check out the type mark, not shared between type and instances
        Dim et As ElementType
        ' Type Mark is looked up on the element's type, and only when an owner element is passed;
        ' the resulting entry is held in tSta and added after the main loop.
        If e IsNot Nothing Then
            et = myGetElement(e.GetTypeId, e.Document)
            ' Elements without a type skip the Type Mark step and go straight to collecting
            ' parameters.
            If et Is Nothing Then GoTo contit
            If chkParExists(et, "Type Mark") Then
                If Detailed Then
                    ' Detailed mode writes "Type Mark:" followed by the value; otherwise only the
                    ' quoted name is written, matching the name-only lines below.
                    tSta &= "Type Mark:" & GetSetParVal(et, "Type Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) & lineSplit
                Else
                    tSta &= myWrap("Type Mark", """", False, False) & lineSplit
                End If
            End If
        End If
contit:
        ' First pass: filter and de-duplicate. The key starts with the parameter name, so the
        ' SortedList orders the parameters by name, then by id, then by value.
        lst = New SortedList(Of String, Parameter)
        Dim ac As Integer = 0
        For Each p In paras
            If MustBeWritable Then
                ' Read-only parameters are dropped here when only writable ones are wanted.
                If p.IsReadOnly Then GoTo Nextp
            End If
            Dim def = TryCast(p.Definition, InternalDefinition)
            If ignoreBuiltinPars Then
                If def IsNot Nothing Then
                    Dim builtin = def.BuiltInParameter
                    ' A definition that is internal and maps to a real BuiltInParameter counts as
                    ' built-in and is skipped when ignoreBuiltinPars is set; shared and project
                    ' parameters pass through.
                    If Not builtin.Equals(BuiltInParameter.INVALID) Then
                        GoTo Nextp
                    End If
                End If
            End If

            ' The display name comes from getHoriVertParName, not directly from Definition.Name,
            ' and the same call is repeated in the second pass.
            par = getHoriVertParName(p)
            Dim pid As String = p.Id.ToString
            val = myParVal(p)
            ' Parameters for which myParVal yields Nothing are left out entirely, so they never
            ' reach the output or parList.
            If val Is Nothing Then GoTo Nextp
            If par.Equals("Text Font") Then
                ' The stored font value is reduced to the bare name, for example Text Font;"Arial"
                ' becomes Arial" after the first Replace and Arial after the second.
                If val.Contains("Text Font;") Then
                    val = val.Replace("Text Font;""", "").Replace("""", "")
                End If
            End If
            ' Example key: "Width:1234:500" for a parameter named Width with id 1234. Two
            ' parameters both named Comments but with ids 10 and 20 give different keys, so both
            ' are kept.
            Dim pbase = par & ":" & pid & ":" & val
            If Not lst.ContainsKey(pbase) Then lst.Add(pbase, p)
            ac += 1
Nextp:
        Next
        ' Second pass: format each kept parameter by its storage type into val, the plain value,
        ' and wrVal, the value passed through myWrap with a double quote.
        For Each p In lst.Values

            If MustBeWritable And p.IsReadOnly Then GoTo Nextp2
            ' With ignoreBuiltinPars, a parameter is also skipped here when its ParameterGroup is
            ' anything other than INVALID, which is a separate test from the BuiltInParameter
            ' check above.
            If ignoreBuiltinPars And p.Definition.ParameterGroup <> BuiltInParameterGroup.INVALID Then GoTo Nextp2
            par = getHoriVertParName(p)
            Select Case p.StorageType
                ' Doubles prefer the unit-formatted AsValueString and fall back to the raw
                ' AsDouble text when that is Nothing.
                Case StorageType.[Double]
                    wrVal = myWrap(p.AsValueString, """", False, False)
                    If wrVal Is Nothing Then wrVal = myWrap(p.AsDouble.ToString, """", False, False)
                    val = p.AsValueString
                    If val Is Nothing Then val = p.AsDouble.ToString
                Case StorageType.Integer
                    ' Integer parameters whose name contains "color" (in any case) are converted
                    ' through Int2RGB with "_" as the separator argument; other integers are
                    ' written as plain numbers.
                    If par.ToLower.Contains("color") Then
                        wrVal = myWrap(Int2RGB(p.AsInteger, "_", Nothing), """", False, False)
                        val = Int2RGB(p.AsInteger, "_", Nothing)
                    Else
                        wrVal = myWrap(p.AsInteger.ToString, """", False, False)
                        val = p.AsInteger.ToString
                    End If
                Case StorageType.[String]
                    'Text Font parameter is not read correctly with Par.Asstring
                    Dim txt As String = p.AsString
                    If p.Definition.Name.Equals("Text Font") Then
                        If txt.Contains("Text Font;") Then
                            txt = txt.Replace("Text Font;""", "").Replace("""", "")
                        End If
                    End If
                    wrVal = myWrap(txt, """", False, False)
                    val = txt
                Case StorageType.ElementId
                    Dim eid As ElementId = p.AsElementId
                    ' Negative ids are kept as numbers. "-1" stays as it is. Other negative ids on
                    ' a built-in parameter whose enum name contains CATEGORY are replaced by the
                    ' category name when getCatbyID finds one.
                    If eid.IntegerValue < 0 Then
                        val = eid.IntegerValue.ToString
                        wrVal = myWrap(val, """", False, False)
                        If val <> "-1" Then
                            Dim BIP = TryCast(p.Definition, InternalDefinition).BuiltInParameter
                            If BIP.ToString.Contains("CATEGORY") Then
                                Dim cat As Category = getCatbyID(eid.IntegerValue, Nothing)
                                If cat IsNot Nothing Then
                                    val = cat.Name
                                    wrVal = myWrap(val, """", False, False)
                                End If
                            Else
                                val = eid.IntegerValue.ToString
                            End If
                        End If
                    Else
                        ' For positive ids, val takes the name from myGetElement and wrVal takes
                        ' it from localDoc; any exception leaves both empty.
                        Try
                            val = myGetElement(eid, Nothing).Name
                            wrVal = myWrap(localDoc.GetElement(eid).Name, """", False, False)
                        Catch ex As Exception
                            wrVal = myWrap("", """", False, False)
                            val = ""
                        End Try
                    End If
                ' Storage types not listed above, such as None, are written as a fixed "Unexposed
                ' parameter" text.
                Case Else
                    wrVal = myWrap("Unexposed parameter", """", False, False)
                    val = "Unexposed Parameter"
            End Select
            ' From here on, par carries the Prefix and the wrapped name; this is also the key used
            ' in parList.
            par = Prefix & wrap(par, False, False, ",")
            ' Line formats: plain gives the name only; Detailed gives name:wrVal,readonly, plus
            ' the BuiltInParameter name when builtinNames is set and the definition is internal;
            ' comma-separated Detailed gives name:wrVal.
            If ComSep = False Then
                If Detailed = False Then
                    retStr &= par & lineSplit
                Else
                    If builtinNames = False Then
                        retStr &= par & ":" & wrVal & "," & p.IsReadOnly.ToString & lineSplit
                    Else
                        Dim definitions = TryCast(p.Definition, InternalDefinition)
                        If definitions IsNot Nothing Then
                            retStr &= par & ":" & wrVal & "," & p.IsReadOnly.ToString & "," & definitions.BuiltInParameter.ToString & lineSplit
                        Else
                            retStr &= par & ":" & wrVal & "," & p.IsReadOnly.ToString & lineSplit
                        End If
                    End If

                End If
            Else
                If Detailed = False Then
                    retStr &= par & lineSplit
                Else
                    retStr &= par & ":" & wrVal & lineSplit
                End If
            End If
            ' A second parameter with the same prefixed name is stored under name plus idsplitchar
            ' plus its id, so both values survive in the returned list.
            If Not parList.ContainsKey(par) Then
                parList.Add(par, val)

            Else    'Append parid if param already exists
                parList.Add(par & idsplitchar & p.Id.ToString, val)
            End If

Nextp2:
        Next

        ' The Type Mark entry is appended before sorting, so it is sorted in with the other
        ' parameters.
        retStr &= tSta

        Dim retStr1 As String = ""
        ' Both branches sort on the ":" separator; comma-separated mode passes True as the third
        ' argument to sortList.
        If Not ComSep Then
            retStr1 = sortList(retStr, lineSplit, False, ":")
        Else
            retStr1 = sortList(retStr, lineSplit, True, ":")
        End If
        ' The Name entry is added after sorting, so it always comes first. Detailed mode follows
        ' it with a comma and the element's name.
        If Not e Is Nothing Then
            If Not Detailed Then
                retStr1 = "Name" & lineSplit & retStr1
            Else
                retStr1 = "Name," & e.Name & lineSplit & retStr1
            End If
        End If
        ' The return type is Object: a SortedList(Of String, String) when asSortedList is set,
        ' otherwise the sorted string, so callers must cast.
        If asSortedList Then Return parList Else Return retStr1
    End Function
    ''' <summary>
    ''' Read the values of the given parameters for each element in a list.
    ''' </summary>
    ''' <param name="pars">a string array object containing the names of the parameters to be read</param>
    ''' <param name="ele">a list of revit elements</param>
    ''' <returns>A two dimensional array of parameter values, one row per element and one column per parameter name,
    ''' in the order they are requested</returns>
    Public Shared Function ListPars(pars() As String, ele As List(Of Element), Optional sortPars() As String = Nothing) As String(,)
        ' One row per element and one column per requested name, for example 3 elements and 2
        ' names give a 3 x 2 array; an empty element list gives zero rows.
        Dim selArr(ele.Count - 1, pars.GetUpperBound(0)) As String
        Dim i As Integer
        i = 0
        For Each e As Element In ele
            For k = 0 To pars.GetUpperBound(0)
                ' A column named "Select" is not read from the element; it gets False, stored as
                ' the string "False".
                If pars(k) = "Select" Then
                    selArr(i, k) = False
                    GoTo contj
                End If
                ' Several parameters can share one name, so every match is tried in turn.
                Dim pList As List(Of Parameter) = e.GetParameters(pars(k))
                If Not pList Is Nothing AndAlso pList.Count > 0 Then
                    For Each p As Parameter In pList
                        Dim temppar As String = Nothing
                        Select Case p.StorageType
                            Case StorageType.[String]
                                temppar = e.Parameter(p.Definition).AsString
                            Case StorageType.Integer
                                temppar = e.Parameter(p.Definition).AsInteger
                                ' Yes/No parameters are shown as "N" for 0 and "Y" for any other
                                ' value, instead of the raw integer.
                                If p.Definition.GetDataType = SpecTypeId.Boolean.YesNo Then
                                    If temppar = 0 Then
                                        temppar = "N"
                                    Else
                                        temppar = "Y"
                                    End If
                                End If
                            Case StorageType.ElementId
                                ' ElementId values are resolved by name through GetSetParVal
                                ' rather than read as a raw id.
                                temppar = GetSetParVal(e, pars(k), "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                            Case StorageType.Double
                                temppar = e.Parameter(p.Definition).AsValueString
                            Case Else
                                Try
                                    temppar = e.Parameter(p.Definition).AsString
                                Catch ex As Exception
                                End Try
                        End Select
                        ' The first non-blank value among same-named parameters fills the cell; if
                        ' all are blank, the cell stays Nothing.
                        If Not String.IsNullOrWhiteSpace(temppar) Then
                            selArr(i, k) = temppar
                            GoTo contj
                        End If
                    Next
                Else
                    ' When the element has no parameter with this name, GetSetParVal is used with
                    ' "NotSet" passed as an argument.
                    selArr(i, k) = GetSetParVal(e, pars(k), "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                End If

contj:
            Next
            i += 1
        Next
        Return selArr
    End Function
    ''' <summary>
    ''' Read all available parameters of an element or elementtype , optionally filter by writable only
    ''' </summary>
    ''' <param name="e">Element that contains the parameterset</param>
    ''' <returns>Return an array of parameter names</returns>
    Public Shared Function ListParsArray(paras As ParameterSet,
                                    Optional ByVal MustBeWritable As Boolean = False, Optional ByVal e As Element = Nothing, Optional descendMaterials As Boolean = False) As String()
        'Adds the name attribute which is not exposed as a parameter.
        Dim acc As Integer = 0
        ' The non-generic SortedList keeps names unique and in key order, and that order becomes
        ' the order of the returned array.
        Dim acl As New SortedList
        Dim ac1 As Integer = 0
        For Each p As Parameter In paras
            If MustBeWritable And p.IsReadOnly Then Continue For
            Dim param As String = getHoriVertParName(p)
            ' For material-reference parameters, the parameters of the first material returned by
            ' getMatsbyName are listed instead, as "parameter:material parameter", for example
            ' "Structural Material:Color".
            If descendMaterials = True AndAlso p.Definition.GetDataType = SpecTypeId.Reference.Material Then
                Dim mat As Material = getMatsbyName("", MYactiveDoc.doc).First
                For Each p1 As Parameter In mat.Parameters
                    Dim par1 As String = getHoriVertParName(p1)
                    Dim parb1 As String = param & ":" & par1
                    If MustBeWritable And p1.IsReadOnly Then Continue For
                    If Not acl.ContainsKey(parb1) Then
                        acl.Add(parb1, parb1)
                        ac1 += 1
                    End If
                Next
                ' The material parameter's own name is not listed; only its combined sub-entries
                ' are.
                Continue For 'ignore actual propertyset name for material separator
            End If
            If Not acl.ContainsKey(param) Then
                acl.Add(param, param)
                ac1 += 1
            End If
        Next
        ' Name is added because it is an element property and not part of the ParameterSet, so it
        ' is always present in the result.
        If Not acl.ContainsKey("Name") Then acl.Add("Name", "Name")

        ' Values are copied out by index, giving a zero-based array in the same sorted order.
        Dim arrList(acl.Count - 1) As String
        Dim i1 = acl.Count - 1
        acc = 0
        While acc <= i1
            arrList(acc) = acl.GetByIndex(acc)
            acc += 1
        End While
        Return arrList
    End Function

    ''' <summary>
    ''' Read all available parameters of an element or elementtype , optionally filter by writable only and return as a sorted string or as SortedList(par name,par value)
    ''' </summary>
    ''' <param name="paras">The parurmeterset coming from the element or elementtype to be processed</param>
    ''' <param name="Prefix">Text placed in front of each parameter name</param>
    ''' <param name="Detailed">Set to True for additional info about the parameter separated by commas, eg Name, param value, readonly state and optionally the builtin name</param>
    ''' <param name="ComSep">Set to True to create a string of comma separated vaues</param>
    ''' <param name="MustBeWritable">Set to True to only list writable parameters</param>
    ''' <param name="e">The element owner of the parameter. Normally set to null</param>
    ''' <param name="commaChar">Set to the listseparator used for the output. Usually a comma ","</param>
    ''' <param name="ignoreBuiltinPars">Set to True. Builtin parameters will be then ignored and not exported</param>
    ''' <param name="lineSplit">Set to CrLf</param>
    ''' <returns>A sorted string of the parameters, or a SortedList(par name,par value) when asSortedList is True</returns>
    Public Shared Function ListParsforCSV(ByVal paras As ParameterSet,
                                      Optional ByVal Prefix As String = "",
                                      Optional ByVal Detailed As Boolean = False,
                                      Optional ByVal ComSep As Boolean = False,
                                      Optional ByVal MustBeWritable As Boolean = False,
                                      Optional ByVal e As Element = Nothing,
                                      Optional ByVal commaChar As String = ",",
                                      Optional ByVal ignoreBuiltinPars As Boolean = False,
                                      Optional ByVal lineSplit As String = vbCrLf,
                                      Optional asSortedList As Boolean = False,
                                      Optional ByVal localDoc As Document = Nothing,
                                      Optional ByVal builtinNames As Boolean = False) As Object
        ' Same two-pass structure as ListPars, but written for CSV: there is no Type Mark entry,
        ' names and values are quoted, and fields are separated by commas.
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        'Line split has to be in sync with calling function!!
        Dim parRow As String = ""
        If ComSep Then lineSplit = commaChar


        Dim p As Parameter
        Dim par As String
        Dim val As String
        Dim parList As New SortedList(Of String, String)
        Dim lst As SortedList(Of String, Parameter)

        lst = New SortedList(Of String, Parameter)
        Dim ac As Integer = 0
        For Each p In paras
            If MustBeWritable Then
                If p.IsReadOnly Then GoTo Nextp
            End If
            Dim def = TryCast(p.Definition, InternalDefinition)
            If ignoreBuiltinPars Then
                If def IsNot Nothing Then
                    Dim builtin = def.BuiltInParameter
                    If Not builtin.Equals(BuiltInParameter.INVALID) Then
                        GoTo Nextp
                    End If
                End If
            End If

            par = getHoriVertParName(p)
            Dim pid As String = p.Id.ToString
            val = myParVal(p)
            ' Unlike ListPars, a parameter whose value is Nothing is not skipped; it is still
            ' keyed and listed.
            Dim pbase = par & ":" & pid & ":" & val
            If Not lst.ContainsKey(pbase) Then lst.Add(pbase, p)
            ac += 1
Nextp:
        Next
        ' An exception during formatting is shown in a message box, and whatever rows were built
        ' before it are kept and still sorted.
        Try
            For Each p In lst.Values

                If MustBeWritable And p.IsReadOnly Then GoTo Nextp2
                If ignoreBuiltinPars And p.Definition.ParameterGroup <> BuiltInParameterGroup.INVALID Then GoTo Nextp2
                par = getHoriVertParName(p)
                Dim wrVal As String
                Select Case p.StorageType
                    Case StorageType.[Double]
                        wrVal = myWrap(p.AsValueString, """", False, False)
                        If wrVal Is Nothing Then wrVal = myWrap(p.AsDouble.ToString, """", False, False)
                        val = p.AsValueString
                        If val Is Nothing Then val = CStr(p.AsDouble)
                    Case StorageType.Integer
                        If par.ToLower.Contains("color") Then
                            wrVal = myWrap(Int2RGB(p.AsInteger, "_", Nothing).ToString, """", False, False)
                            val = Int2RGB(p.AsInteger, "_", Nothing)
                        Else
                            wrVal = myWrap(p.AsInteger.ToString, """", False, False)
                            val = p.AsInteger.ToString
                        End If
                    ' String values are written as AsString returns them, without the Text Font
                    ' clean-up done in ListPars.
                    Case StorageType.String
                        wrVal = myWrap(p.AsString, """", False, False)
                        val = p.AsString
                    Case StorageType.ElementId
                        Dim eid As ElementId = p.AsElementId
                        If eid.IntegerValue < 0 Then
                            val = eid.IntegerValue.ToString
                            wrVal = myWrap(val, """", False, False)
                            If val <> "-1" Then
                                Dim BIP = TryCast(p.Definition, InternalDefinition).BuiltInParameter
                                If BIP.ToString.Contains("CATEGORY") Then
                                    Dim cat As Category = getCatbyID(eid.IntegerValue, Nothing)
                                    If cat IsNot Nothing Then
                                        val = cat.Name
                                        wrVal = myWrap(val, """", False, False)
                                    End If
                                Else
                                    val = eid.IntegerValue.ToString
                                End If
                            End If
                        Else
                            Try
                                val = myGetElement(eid, Nothing).Name
                                wrVal = myWrap(localDoc.GetElement(eid).Name, """", False, False)
                            Catch ex As Exception
                                ' On a lookup failure, wrVal is built with wrap rather than
                                ' myWrap, while val is set to empty as in ListPars.
                                wrVal = wrap("", False, False, ",")
                                val = ""
                            End Try
                        End If
                    Case Else
                        wrVal = myWrap("Unexposed parameter", """", False, False)
                        val = "Unexposed Parameter"
                End Select
                ' Here the name is passed to myWrap with True as its third argument, which differs
                ' from the wrap call used in ListPars.
                par = Prefix & myWrap(par, """", True, False)
                If ComSep = False Then
                    If Detailed = False Then
                        parRow &= par & lineSplit
                    Else
                        If builtinNames = False Then
                            ' Detailed rows use a comma between name and value, for example
                            ' name,value,False, instead of the colon used in ListPars.
                            parRow &= par & "," & myWrap(val, """", True, False) & "," & p.IsReadOnly.ToString & lineSplit
                        Else
                            Dim definitions = TryCast(p.Definition, InternalDefinition)
                            If definitions IsNot Nothing Then
                                parRow &= par & "," & myWrap(val, """", True, False) & "," & p.IsReadOnly.ToString & "," & definitions.BuiltInParameter.ToString & lineSplit
                            Else
                                parRow &= par & "," & myWrap(val, """", True, False) & "," & p.IsReadOnly.ToString & lineSplit
                            End If
                        End If

                    End If
                Else
                    If Detailed = False Then
                        parRow &= par & lineSplit
                    Else
                        parRow &= par & "," & myWrap(val, """", True, False) & lineSplit
                    End If
                End If
                ' Duplicate names get the id suffix in the same way as in ListPars, so parList
                ' keys stay distinct.
                If Not parList.ContainsKey(par) Then
                    parList.Add(par, val)

                Else    'Append parid if param already exists
                    parList.Add(par & idsplitchar & p.Id.ToString, val)
                End If

Nextp2:
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Dim retStr1 As String = ""
        If Not ComSep Then
            ' The sort uses ";" as the separator argument where ListPars uses ":".
            retStr1 = sortList(parRow, lineSplit, False, ";")
        Else
            retStr1 = sortList(parRow, lineSplit, True, ";")
        End If
        ' The Name entry is placed first after sorting, as in ListPars.
        If Not e Is Nothing Then
            If Not Detailed Then
                retStr1 = "Name" & lineSplit & retStr1
            Else
                retStr1 = "Name," & e.Name & lineSplit & retStr1
            End If
        End If
        ' The return value is either a SortedList or a String, typed as Object, selected by
        ' asSortedList.
        If asSortedList Then Return parList Else Return retStr1
    End Function
End Class
