' Edits and evaluates family-type parameter values in an open Revit family document, and builds
' review output for the family-processing run. getSetParValForAllTypes walks every FamilyType and
' makes each one the FamilyManager's current type. It then writes a value, a formula or a case
' change to one parameter, passing any value that contains '<' to complexMathFamilyType. That
' method resolves parameter names and numbers through getFamilyTypeParameterValue and evaluates
' the expression from left to right. Failures are mostly appended to the shared errlogString
' rather than thrown, so callers read that log after the call. warningSort and manualEditSort read
' registers left by an earlier scan: the first turns warning rows into a spreadsheet, and the
' second lets the user pick family files to open in Revit.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.Attributes
Imports System.IO
Imports System.IO.Path
Imports System.Windows.Forms
Imports Autodesk.Revit.DB.ExtensibleStorage
Partial Public Class ProcessFiles
    Implements Autodesk.Revit.UI.IExternalCommand

    ''' <summary>
    ''' Set a parameter value in every family type - how returns if not possible
    ''' </summary>
    ''' <param name="fdoc_local">Document of family being processed</param>
    ''' <param name="famParas">Family parameter set</param>
    ''' <param name="famParName">Parameter name to be set</param>
    ''' <param name="newFamParVal">Value or Empty for no change</param>
    ''' <param name="changeCase">Upper, lower, proper, No Change</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getSetParValForAllTypes(ByRef fdoc_local As Document, ByVal famParas As FamilyParameterSet, ByVal famParName As String, Optional ByVal newFamParVal As String = "NotSet", Optional ByVal changeCase As String = "") As Object
        'If not Null, and not "NotSet", then set. Set to Null to clear parameter
        Dim currentPar As String = ""
        Dim famParVal As Object
        Dim pfam_Manager As FamilyManager = fdoc_local.FamilyManager
        ' setNewFamParVal keeps the caller's value because newFamParVal is overwritten for each
        ' type (by a calculated result, or by "0"/"1" for yes/no words). It is restored at the top
        ' of every loop pass.
        Dim setNewFamParVal As String = newFamParVal
        ' The exact-name lookup runs first. If it returns Nothing, the loop below compares names
        ' case-insensitively, so "width" matches a parameter defined as "Width".
        Dim curFamPar As FamilyParameter = pfam_Manager.Parameter(famParName)
        If curFamPar Is Nothing Then
            'Try harder
            For Each param As FamilyParameter In famParas
                If LCase(param.Definition.Name) = LCase(famParName) Then
                    curFamPar = param
                    Exit For
                End If
            Next
        End If
        ' With no match the method logs and returns False before any type is touched, so no
        ' CurrentType change or write happens.
        If curFamPar Is Nothing Then
            errlogString = errlogString & errFiller & "Parameter: " & famParName & ", not part of this family." & vbCrLf
            Return False
        End If
        ' The iterator covers every type of the family, and Reset positions it before the first
        ' element so the first MoveNext lands on the first type.
        Dim famtypesiter As FamilyTypeSetIterator = pfam_Manager.Types.ForwardIterator
        famtypesiter.Reset()
        ' An exception not caught by the inner Try blocks ends the loop. Earlier types stay
        ' changed, later ones stay untouched, and the method returns False.
        Try
            Dim paramString As String
            While famtypesiter.MoveNext()
                'Process each type
                newFamParVal = setNewFamParVal
                Dim newFamType As FamilyType = CType(famtypesiter.Current, FamilyType)
                famParVal = Nothing
                ' The default "NotSet" is not blank, so a call that only changes case still logs
                ' this line, showing Value: NotSet.
                If Not String.IsNullOrWhiteSpace(newFamParVal) Then
                    errlogString = errlogString & errFiller & "Processing Family Type: " & newFamType.Name & ". Parameter: " & famParName & ". Value: " & newFamParVal & vbCrLf
                End If
                Dim sChangecaseMessage As String = ""
                ' Empty, "NA" and "No Change" all normalise changeCase to an empty string, which
                ' matches no case in the later Select and so leaves text as it is. Because
                ' changeCase is the parameter itself, the normalised value carries into later
                ' types.
                If Not String.IsNullOrWhiteSpace(changeCase) And changeCase <> "NA" And changeCase <> "No Change" Then
                    sChangecaseMessage = errFiller & "Processing Family Type: " & newFamType.Name & ". Parameter: " & famParName & ". Change Case: " & changeCase & vbCrLf
                Else
                    changeCase = ""
                End If
                ' A value such as "<Width>*2" is evaluated separately for each type, because each
                ' type can hold different parameter values. The brackets are stripped for the
                ' expression, and the original text is passed along so it can be returned when the
                ' expression can't be computed.
                If newFamParVal.Contains("<") Then
                    newFamParVal = complexMathFamilyType(pfam_Manager, newFamType, newFamParVal.Replace("<", "").Replace(">", ""), newFamParVal)
                    errlogString = errlogString & errFiller & "Processing Family Type: " & newFamType.Name & ". Parameter: " & famParName & ". Calculated Value: " & newFamParVal & vbCrLf
                End If
                ' FamilyManager.Set and SetFormula act on the current type, so the type must be
                ' made current before any write below. Otherwise the value would land on whichever
                ' type was current before.
                pfam_Manager.CurrentType = newFamType
                ' A value starting "=formula" (any case) clears the parameter's formula by passing
                ' Nothing. The plain "formula" prefix, tested next, sets one.
                If newFamParVal.ToLower.IndexOf("=formula") = 0 Then
                    Dim famparam As FamilyParameter = pfam_Manager.Parameter(famParName)
                    If Not famparam Is Nothing Then
                        Try
                            pfam_Manager.SetFormula(famparam, Nothing)
                        Catch ex As Exception
                            errlogString = errlogString & errFiller & "Failed clearing formula " & famParName & " to nothing" & vbCrLf & ex.Message & vbCrLf
                        End Try
                    Else
                        errlogString = errlogString & errFiller & "Failed setting parameter formula" & famParName & ". Does not exist." & vbCrLf
                    End If
                ElseIf newFamParVal.ToLower.IndexOf("formula") = 0 Then
                    'Setting parameter formula
                    Dim famparam As FamilyParameter = pfam_Manager.Parameter(famParName)
                    ' Mid is 1-based, so the text from character 9 on is kept, dropping "formula"
                    ' and one separator character: "formula=Height/2" gives "Height/2".
                    Dim txt As String = Mid(newFamParVal, 9)
                    If Not famparam Is Nothing Then
                        Try
                            ' A formula belongs to the parameter rather than to one type, so this
                            ' call repeats with the same text for every type. A rejected formula
                            ' is logged and the loop moves to the next type.
                            pfam_Manager.SetFormula(famparam, txt)
                        Catch ex As Exception
                            errlogString = errlogString & errFiller & "Failed setting parameter " & famParName & " to formula " & txt & vbCrLf & ex.Message & vbCrLf
                        End Try
                    Else
                        errlogString = errlogString & errFiller & "Failed setting parameter " & famParName & ". Does not exist." & vbCrLf
                    End If
                Else
                    ' Values that are not formula commands are written according to how Revit
                    ' stores the parameter. Each branch first records the current value in
                    ' famParVal, as text or "null" when the type holds no value.
                    Select Case curFamPar.StorageType
                        Case StorageType.String
                            'Str
                            If newFamType.HasValue(curFamPar) Then
                                famParVal = newFamType.AsString(curFamPar)
                            Else
                                famParVal = "null"
                            End If
                            ' Only a real value is written. "NotSet" and blank leave the string
                            ' alone, while "null" in any case clears it to an empty string.
                            If newFamParVal <> "NotSet" And Not String.IsNullOrWhiteSpace(newFamParVal) Then
                                If newFamParVal.ToLower <> "null" Then
                                    'Set parameter value, unless null (clear parameter value).
                                    Try
                                        pfam_Manager.Set(curFamPar, newFamParVal)
                                    Catch ex As Exception
                                        errlogString = errlogString & errFiller & "Failed setting string parameter " & famParName & ". Invalid value " & newFamParVal & vbCrLf
                                    End Try
                                Else
                                    Try
                                        pfam_Manager.Set(curFamPar, "")
                                    Catch ex As Exception
                                        errlogString = errlogString & errFiller & "Failed setting string parameter " & famParName & ". Invalid value 'null'" & vbCrLf
                                    End Try

                                End If
                                ' Reading back after the write means the case change below works
                                ' on the value now stored, whether it was just set or left as it
                                ' was.
                                paramString = newFamType.AsString(curFamPar)
                            Else
                                paramString = newFamType.AsString(curFamPar)
                            End If
                            'Change Case
                            If String.IsNullOrWhiteSpace(paramString) Then Continue While
                            Dim tmp As String
                            Select Case changeCase.ToLower
                                Case ("upper")
                                    tmp = paramString.ToUpper
                                    ' Writing only when the converted text differs avoids a
                                    ' needless Set and keeps the log to real changes. The
                                    ' case-change heading is added just before the "Changed:" line
                                    ' for this type.
                                    If tmp <> paramString Then
                                        Try
                                            pfam_Manager.Set(curFamPar, tmp)
                                            errlogString &= sChangecaseMessage
                                            errlogString = errlogString & errFiller & "Changed: " & paramString & " to " & tmp & vbCrLf
                                        Catch ex As Exception
                                            errlogString = errlogString & errFiller & "Failed changing case of string parameter " & famParName & " to " & tmp & vbCrLf
                                        End Try
                                    End If
                                Case ("lower")
                                    tmp = paramString.ToLower
                                    If tmp <> paramString Then
                                        Try
                                            pfam_Manager.Set(curFamPar, tmp)
                                            errlogString &= sChangecaseMessage
                                            errlogString = errlogString & errFiller & "Changed: " & paramString & " to " & tmp & vbCrLf
                                        Catch ex As Exception
                                            errlogString = errlogString & errFiller & "Failed changing case of string parameter " & famParName & " to " & tmp & vbCrLf
                                        End Try
                                    End If
                                Case ("proper")
                                    ' ProperCase capitalises the first letter of each word and
                                    ' lowers the rest, so "FIRE DOOR" becomes "Fire Door".
                                    tmp = StrConv(paramString, VbStrConv.ProperCase)
                                    If tmp <> paramString Then
                                        Try
                                            pfam_Manager.Set(curFamPar, tmp)
                                            errlogString &= sChangecaseMessage
                                            errlogString = errlogString & errFiller & "Changed: " & paramString & " to " & tmp & vbCrLf
                                        Catch ex As Exception
                                            errlogString = errlogString & errFiller & "Failed changing case of string parameter " & famParName & " to " & tmp & vbCrLf
                                        End Try
                                    End If
                                Case Else
                            End Select
                            'End Change Case
                        Case StorageType.Double
                            If newFamType.HasValue(curFamPar) Then
                                famParVal = newFamType.AsDouble(curFamPar)
                            Else
                                famParVal = "null"
                            End If

                            ' Blank and "NotSet" leave the number alone. Otherwise the text, which
                            ' may be a result calculated from '<...>', goes to
                            ' Utils.setFamPartoDoubleVal as it stands.
                            If newFamParVal <> "NotSet" And Not String.IsNullOrWhiteSpace(newFamParVal) Then
                                Utils.setFamPartoDoubleVal(pfam_Manager, curFamPar, newFamParVal)
                            End If
                        Case StorageType.Integer
                            If newFamType.HasValue(curFamPar) Then
                                ' Yes/No parameters store 0 or 1 as an integer, so they are read
                                ' back as "No" or "Yes". Other integer parameters keep their
                                ' number as text.
                                If curFamPar.Definition.GetDataType = SpecTypeId.Boolean.YesNo Then
                                    'has to be either 0 or 1
                                    If newFamType.AsInteger(curFamPar) = 0 Then
                                        famParVal = "No"
                                    Else
                                        famParVal = "Yes"
                                    End If
                                Else
                                    famParVal = newFamType.AsInteger(curFamPar).ToString
                                End If
                            Else
                                famParVal = "null"
                            End If
                            ' This test uses IsNullOrEmpty, so a whitespace-only value reaches
                            ' CInt, fails to convert and is logged as invalid.
                            If newFamParVal <> "NotSet" And Not String.IsNullOrEmpty(newFamParVal) Then
                                ' The four words map to "0" or "1" (the integers become strings
                                ' again because newFamParVal is a String), so "Yes", "TRUE" or
                                ' "no" can set a Yes/No parameter. Any other text goes to CInt as
                                ' typed.
                                If LCase(newFamParVal) = "false" Then newFamParVal = 0
                                If LCase(newFamParVal) = "true" Then newFamParVal = 1
                                If LCase(newFamParVal) = "no" Then newFamParVal = 0
                                If LCase(newFamParVal) = "yes" Then newFamParVal = 1
                                Try
                                    ' CInt rounds a tie to the nearest even integer, so "2.5"
                                    ' stores 2. A value CInt cannot convert is logged as invalid.
                                    pfam_Manager.Set(curFamPar, CInt(newFamParVal))
                                Catch ex As Exception
                                    errlogString = errlogString & errFiller & "Failed setting integer parameter " & famParName & ". Invalid value " & newFamParVal & vbCrLf
                                End Try
                            End If
                        Case StorageType.ElementId
                            ' The current id decides both whether to act and which element class
                            ' the new value is looked up in.
                            Dim famParValID As ElementId = newFamType.AsElementId(curFamPar)
                            'newFamParVal can be "NotSet", null or string.
                            If famParValID.IntegerValue < 0 Then Continue While
                            Try
                                ' currentPar holds the current element's name for the comparison
                                ' below. A failure here is passed to Utils.writelog and processing
                                ' carries on.
                                currentPar = fdoc_local.GetElement(famParValID).Name
                            Catch ex As Exception
                                Utils.writelog(ex.Message & ex.StackTrace, "", False, False, False, False, False, False)
                            End Try
                            ' A write happens only when a value was supplied, the parameter is
                            ' editable and the current element's name differs, so re-running with
                            ' the same name does nothing.
                            If newFamParVal <> "NotSet" And Not curFamPar.IsReadOnly And currentPar <> newFamParVal Then
                                Dim newFamParValID As ElementId
                                Dim truss As Element = fdoc_local.GetElement(famParValID)
                                'and if not null then need to set
                                newFamParValID = Utils.getsetElementIdbyTypeandName((fdoc_local.GetElement(famParValID)).GetType.Name, newFamParVal, fdoc_local, True)
                                Try
                                    pfam_Manager.Set(curFamPar, newFamParValID)
                                    currentPar = fdoc_local.GetElement(famParValID).Name
                                Catch ex As Exception
                                    errlogString = errlogString & errFiller & "Failed setting element parameter " & famParName & " to " & newFamParVal & vbCrLf & ex.Message & vbCrLf

                                End Try
                            End If
                            Continue While
                        Case Else
                            ' StorageType.None and any other storage kinds are only reported,
                            ' never written.
                            famParVal = "Unexposed parameter"
                    End Select
                End If
            End While
        Catch ex As Exception
            ' The message and stack trace go to the log with no type name, so the entries logged
            ' just before show which type was in progress.
            errlogString = errlogString & ex.Message & ex.StackTrace & vbCrLf
            Return False
        End Try
        ' True means the loop finished. Individual Set or SetFormula failures are only logged, so
        ' True does not mean every type was changed.
        Return True
    End Function

    ''' <summary>
    ''' Get string representation of FamilyType parameter value
    ''' </summary>
    ''' <param name="ft"></param>
    ''' <param name="fampara"></param>
    ''' <param name="nativeUnits">If true will return value in feet or US feet and fractional inches</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getFamilyTypeParameterValue(ByVal ft As FamilyType, ByVal fampara As FamilyParameter, Optional ByVal nativeUnits As Boolean = False) As String
        ' The result is text whatever the storage, so numeric callers such as
        ' complexMathFamilyType convert it back.
        Select Case fampara.StorageType
            Case StorageType.String
                Return ft.AsString(fampara)
            Case StorageType.Double
                ' nativeUnits returns the raw double in Revit internal units (feet for lengths, so
                ' 18 inches reads 1.5). Otherwise AsValueString formats the value with the
                ' document's units, which may include unit symbols.
                If nativeUnits Then
                    ' AsDouble and AsInteger return nullable values, and .Value throws when the
                    ' type holds no value for the parameter.
                    Return CStr(ft.AsDouble(fampara).Value)
                Else
                    Return ft.AsValueString(fampara)
                End If
            Case StorageType.Integer
                Return CStr(ft.AsInteger(fampara).Value)
            Case StorageType.ElementId
                ' Element references come back as their integer id, not as a name.
                Return ft.AsElementId(fampara).IntegerValue.ToString()
            Case Else
                Return "Unexposed parameter"
        End Select
    End Function

    ''' <summary>
    ''' Do a complex calculation (multi) with parameters
    ''' </summary>
    ''' <param name="fm"></param>
    ''' <param name="ft"></param>
    ''' <param name="multi"></param>
    ''' <param name="withGreatandLess"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function complexMathFamilyType(ByVal fm As FamilyManager, ByVal ft As FamilyType, ByVal multi As String, ByVal withGreatandLess As String) As String
        ' multi is the expression without angle brackets and withGreatandLess is the original
        ' text. The result is a number as text, a parameter's value, or whatever
        ' generateParameterisedValue or the Catch return for text that can't be computed.
        Try
            Dim fampar As FamilyParameter = Nothing
            ' An expression that is just one parameter name returns that parameter's value
            ' directly, formatted with the document's units.
            If Utils.chkFamilyParameterExists(multi, fm.Parameters, fampar, Nothing, Nothing) Then
                'This is just a parameter, only
                Return getFamilyTypeParameterValue(ft, fampar)
            End If
            'Try without <> as the user may not have included these
            If Utils.chkFamilyParameterExists(multi.Replace("<", "").Replace(">", ""), fm.Parameters, fampar, Nothing, Nothing) Then
                'This is just a parameter, only
                Return getFamilyTypeParameterValue(ft, fampar)
            End If


            'Check if the parameter has a value (cannot have a value = parameter)
            Dim chararray() As Char = {"("c, ")"c, "+"c, "-"c, "*"c, "/"c}
            ' Without a bracket or one of + - * / the text is not arithmetic. It then goes to
            ' generateParameterisedValue with the original text, unless a parameter was resolved
            ' into fampar above.
            Dim iscomplex As Boolean = False
            For ii As Integer = 0 To chararray.GetUpperBound(0)
                If multi.Contains(chararray(ii)) Then
                    iscomplex = True
                    Exit For
                End If
            Next
            If Not iscomplex Then
                If fampar Is Nothing Then Return generateParameterisedValue(fm, ft, withGreatandLess, False)
                Return getFamilyTypeParameterValue(ft, fampar)
            End If

            ' Evaluation is a single left-to-right pass with no operator precedence. Each bracket
            ' depth has its own running total (numcalc), pending operator (lastoperator) and flag
            ' for whether that total has started (gotnumcalc). The arrays have indices 0 to 4, so
            ' at most four brackets can be nested, and a fifth raises an exception that the Catch
            ' answers with the original text.
            Dim item As String = ""
            Dim bracket As Integer = 0
            Dim lastnumcalc As Double = 0
            Dim numcalc(4) As Double
            Dim gotnumcalc(4) As Boolean
            Dim lastoperator(4) As String

            Dim testchar As Char
            ' lastiwasop is set when a name or number character is collected and cleared after
            ' ')'. This way an operator right after a closing bracket does not try to fold an
            ' empty operand.
            Dim lastiwasop As Boolean = True
            For ii As Integer = 0 To multi.Length - 1
                testchar = multi.Chars(ii)
                If chararray.Contains(testchar) Then
                    Select Case testchar
                        Case "(" 'bracket - itemlist(bracket) contains multipliers
                            ' lastnumcalc becomes -1, which is the operand folded in if the
                            ' bracket closes straight away with nothing inside.
                            bracket = bracket + 1
                            lastnumcalc = -1
                        Case ")" 'end bracket
                            ' Closing folds any pending item into this depth's total with its
                            ' pending operator, then folds that total into the outer depth. For
                            ' "(A+B)*C": '+' sets numcalc(1)=A, ')' makes
                            ' numcalc(1)=smallmath(A,"+",B) and then
                            ' numcalc(0)=smallmath(0,"",that), '*' only records itself, and the
                            ' end folds C in with "*".
                            If Not String.IsNullOrWhiteSpace(item) Then
                                'Get fampar value
                                'This is the first occurence
                                If Utils.chkFamilyParameterExists(item, fm.Parameters, fampar, Nothing, Nothing) Then
                                    'get fam par value
                                    If fampar.Definition.GetDataType = SpecTypeId.String.Text Then
                                        ' A Text parameter can't take part in arithmetic, so the
                                        ' whole expression is handed to generateParameterisedValue
                                        ' with the original text instead.
                                        Return generateParameterisedValue(fm, ft, withGreatandLess, False)
                                    End If
                                    ' The value string is converted implicitly to Double. A
                                    ' formatted value that isn't numeric throws, and the Catch
                                    ' then returns the original text.
                                    lastnumcalc = getFamilyTypeParameterValue(ft, fampar)
                                Else
                                    If Not IsNumeric(item) Then
                                        'its not a parameter - cannot process text
                                        Return generateParameterisedValue(fm, ft, withGreatandLess, False)
                                    End If
                                    lastnumcalc = CDbl(item)
                                End If
                            End If
                            item = ""
                            numcalc(bracket) = ImportExportFormatted.smallmath(numcalc(bracket), lastoperator(bracket), lastnumcalc)
                            lastoperator(bracket) = ""
                            lastnumcalc = numcalc(bracket)
                            ' Clearing gotnumcalc lets the next bracket opened at this depth start
                            ' a fresh total from its first operand.
                            gotnumcalc(bracket) = False
                            bracket = bracket - 1
                            numcalc(bracket) = ImportExportFormatted.smallmath(numcalc(bracket), lastoperator(bracket), lastnumcalc)
                            ' The outer total now counts as started, so an operator after ')' only
                            ' records itself.
                            gotnumcalc(bracket) = True
                            lastiwasop = False
                        Case "+", "-", "*", "/" 'operators
                            ' The first operator at a depth turns the collected item into the
                            ' starting total, and the operator is applied later, when the next
                            ' operand arrives. For "W*2+1": '*' sets the total to W, '+' folds 2
                            ' in with "*", and the end folds 1 in with "+", strictly left to
                            ' right.
                            If Not gotnumcalc(bracket) Then
                                If Utils.chkFamilyParameterExists(item, fm.Parameters, fampar, Nothing, Nothing) Then
                                    'get fam par value
                                    If fampar.Definition.GetDataType = SpecTypeId.String.Text Then
                                        Return generateParameterisedValue(fm, ft, withGreatandLess, False)
                                    End If
                                    lastnumcalc = getFamilyTypeParameterValue(ft, fampar)
                                Else
                                    If Not IsNumeric(item) Then
                                        'its not a parameter - cannot process text
                                        Return generateParameterisedValue(fm, ft, withGreatandLess, False)
                                    End If
                                    lastnumcalc = CDbl(item)
                                End If
                                item = ""
                                numcalc(bracket) = lastnumcalc
                                gotnumcalc(bracket) = True
                            Else
                                'got num calc
                                If lastiwasop Then
                                    If Not String.IsNullOrWhiteSpace(item) Then
                                        'get fampar val
                                        If Utils.chkFamilyParameterExists(item, fm.Parameters, fampar, Nothing, Nothing) Then
                                            If fampar.Definition.GetDataType = SpecTypeId.String.Text Then
                                                Return generateParameterisedValue(fm, ft, withGreatandLess, False)
                                            End If
                                            'get fam par value
                                            lastnumcalc = getFamilyTypeParameterValue(ft, fampar)
                                        Else
                                            If Not IsNumeric(item) Then
                                                'its not a parameter - cannot process text
                                                Return generateParameterisedValue(fm, ft, withGreatandLess, False)
                                            End If
                                            lastnumcalc = CDbl(item)
                                        End If
                                        numcalc(bracket) = ImportExportFormatted.smallmath(numcalc(bracket), lastoperator(bracket), lastnumcalc)
                                    End If
                                    item = ""
                                End If
                            End If
                            ' The operator is stored for the next operand, so a trailing operator
                            ' with nothing after it is never applied.
                            lastoperator(bracket) = CStr(testchar)
                        Case Else
                            'do nothing
                    End Select
                Else
                    ' Every character that is not a bracket or operator, including digits, letters
                    ' and spaces, is gathered into item until the next bracket or operator.
                    item = item & testchar
                    lastiwasop = True
                End If
            Next
            ' After the loop the last item is handled as an operator would handle it: it starts
            ' the total if none exists yet, otherwise it is folded in with the pending operator.
            If Not gotnumcalc(bracket) Then
                If Utils.chkFamilyParameterExists(item, fm.Parameters, fampar, Nothing, Nothing) Then
                    'get fam par value
                    If fampar.Definition.GetDataType = SpecTypeId.String.Text Then
                        Return generateParameterisedValue(fm, ft, withGreatandLess, False)
                    End If
                    lastnumcalc = getFamilyTypeParameterValue(ft, fampar)
                Else
                    If Not IsNumeric(item) Then
                        'its not a parameter - cannot process text
                        Return generateParameterisedValue(fm, ft, withGreatandLess, False)
                    End If
                    lastnumcalc = CDbl(item)
                End If
                item = ""
                numcalc(bracket) = lastnumcalc
                gotnumcalc(bracket) = True
            Else
                'got num calc
                If lastiwasop Then
                    If Not String.IsNullOrWhiteSpace(item) Then
                        'get fampar val
                        If Utils.chkFamilyParameterExists(item, fm.Parameters, fampar, Nothing, Nothing) Then
                            If fampar.Definition.GetDataType = SpecTypeId.String.Text Then
                                Return generateParameterisedValue(fm, ft, withGreatandLess, False)
                            End If
                            'get fam par value
                            lastnumcalc = getFamilyTypeParameterValue(ft, fampar)
                        Else
                            If Not IsNumeric(item) Then
                                'its not a parameter - cannot process text
                                Return generateParameterisedValue(fm, ft, withGreatandLess, False)
                            End If
                            lastnumcalc = CDbl(item)
                        End If
                    End If
                    item = ""
                    numcalc(bracket) = ImportExportFormatted.smallmath(numcalc(bracket), lastoperator(bracket), lastnumcalc)
                End If
            End If
            ' Only the depth-0 total is returned, formatted by ToString with the current culture.
            ' An unclosed bracket leaves its total at its own depth, which is not returned.
            Return numcalc(0).ToString()
        Catch ex As Exception
            ' After the message the function returns the original text.
            MsgBox(ex.Message & ex.StackTrace)
            Return withGreatandLess
        End Try
    End Function

    ''' <summary>
    ''' Check if a register file exists. If so, check if any of the files require processing - e.g. regenerate
    ''' if so, make a backup of that file and overwrite the original.
    ''' </summary>
    ''' <param name="fname">Process files register</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function warningSort(ByVal fname As String) As Boolean
        ' fname is the register written by a scan, and without it there is nothing to report.
        If Not File.Exists(fname) Then
            TaskDialog.Show("Open Excel File", "File does not exist. You must first scan family files.")
            Return False
        End If
        Dim ExcelFile As String = ProcessFiles.cntrlDirectory & Utils.excelFileName("warnings")
        If File.Exists(ExcelFile) Then
            ' An existing workbook leads to a choice: 2 opens it as it is, 1 deletes it so it is
            ' rebuilt below, and any other answer stops.
            Dim op As Integer = Utils.getOpenRegenResponse(True, False)
            If op = 2 Then
                'Open the existing file
                Dim resExisting As Boolean = Utils.openFileInDefApp(ExcelFile, False, False)
                Return True
            ElseIf op = 1 Then
                'Overwrite file selected, delete existing
                Try
                    File.Delete(ExcelFile)
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return False
                End Try
            Else
                Return False
            End If
        End If
        ' Rows are joined with "{" rather than a comma, so cells that contain commas stay whole
        ' when the text is split back into columns. A cell containing "{" would still be split.
        Dim sdel As String = "{"
        Dim conf As Boolean = False
        ' The read is filtered by "WARN", and a True conf from the reader ends the method without
        ' output.
        Dim ReadProcessData As String(,) = Utils.ExcelReadCSV(fname, 0, 0, False, -2, "WARN", conf)
        If conf Then Return False
        If ReadProcessData Is Nothing Then
            MsgBox("No warning messages found. Try scanning at a more detailed level.")
            Return False
        End If
        Dim valuesDict As New SortedList
        Dim accumMatrix As String = ""
        Dim tcnt As Integer = 0
        For ir As Integer = 0 To UBound(ReadProcessData, 1)
            For jc As Integer = 0 To UBound(ReadProcessData, 2)
                ' Each cell containing "WARN" adds the whole row followed by that cell as an extra
                ' last column. A row with two such cells therefore appears twice, once per
                ' warning.
                If ReadProcessData(ir, jc).Contains("WARN") Then
                    For ic As Integer = 0 To UBound(ReadProcessData, 2)
                        accumMatrix = accumMatrix & ReadProcessData(ir, ic) & sdel
                    Next
                    accumMatrix = accumMatrix & ReadProcessData(ir, jc) & vbCrLf
                    tcnt = tcnt + 1
                End If
            Next
        Next
        If tcnt = 0 Then
            MsgBox("No warning messages found. Try scanning at a more detailed level.")
            Return False
        End If

        ' Double quotes left from the CSV are removed before the text is split into rows on line
        ' breaks and into columns on "{".
        Dim mystr As String(,) = Utils.stringToArray(accumMatrix.Replace("""", ""), False, vbCrLf, sdel, -1, -1)
        Utils.ExcelWrite(ExcelFile, mystr, Nothing, True, False, False, Nothing, False, False, True, Nothing, False, False, ":")
        ' The workbook is opened right after writing, and the method reports True even if opening
        ' it fails.
        Dim res As Boolean = Utils.openFileInDefApp(ExcelFile, False, False)
        Return True
    End Function

    ''' <summary>
    ''' Shows the register of families needing manual edits (main family, nested family, cause) with
    ''' duplicates removed, and opens each row the user keeps whose first column is an existing
    ''' file.
    ''' </summary>
    Public Shared Function manualEditSort(ByVal fname As String) As Boolean
        If Not File.Exists(fname) Then
            TaskDialog.Show("Open Excel File", "There are no files requiring manual editing")
            Return False
        End If
        ' Rows split on line breaks and columns on commas, so the first column must hold a full
        ' file path for the open step below.
        Dim ReadProcessData As String(,) = Utils.stringToArray(Utils.textFileRead(fname, True), False, vbCrLf, ",", -1, -1)
        Dim newdata As String(,) = Utils.checkForDuplicates(ReadProcessData, -1)
        ' The dialog's returned text uses the same comma and line-break layout, which is why it is
        ' split again the same way.
        Dim newdata1 As String = CStr(Utils.advancedErrorlogbox(newdata, "Select Files to Edit", "Open", ",", "Main family,Nested Family,Cause", True, 2, vbCrLf, True, "PROCESS FAMILIES", False, 0, False, Nothing, True, True, False, Nothing, False, False, False, Nothing, Nothing, Nothing, False, "", Nothing, False))
        ReadProcessData = Utils.stringToArray(newdata1, False, vbCrLf, ",", -1, -1)
        ' Each OpenAndActivateDocument call makes that document active, so after the loop the last
        ' one opened is the active document. A failure is logged and the loop carries on.
        For irow As Integer = 0 To ReadProcessData.GetUpperBound(0)
            If File.Exists(ReadProcessData(irow, 0)) Then
                Try
                    uiapp.OpenAndActivateDocument(ReadProcessData(irow, 0))
                Catch ex As Exception
                    errlogString = errlogString & "Failed to open: " & ReadProcessData(irow, 0)
                End Try
            End If
        Next
        ' True is returned once the register exists, whether or not any file opened.
        Return True
    End Function


End Class
