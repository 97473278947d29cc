' Reads one Revit parameter as text and, when a new value is given, writes that value first and
' returns the text left afterwards. The method branches on the parameter's StorageType. Double
' values are compared and set through unit-aware strings or raw numbers. Element ids are resolved
' to element or category names. Integers are shown as colour triplets or Yes/No labels, and
' strings are set directly. The sentinel "NotSet" means read only. The returned strings "Failed"
' and "NotFound" and the ByRef retUpdated tell the caller what happened.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Del = Autodesk.Revit.DB.ImportInstance

Partial Public Class Utils

    ''' <summary>
    ''' newValue defaults to "NotSet", so callers that omit it only read. A doc argument is ignored
    ''' because it is replaced by elem.Document. decimalPlaces is never read.
    ''' </summary>
    Public Shared Function GetSetParVal(ByRef elem As Element, para As Parameter, Optional newValue As String = "NotSet", Optional NoOverwrite As Boolean = False, Optional ByVal doc As Document = Nothing, Optional ByVal NativeVal As Boolean = False, Optional ByVal asYesNo As String() = Nothing, Optional reportNotFound As Boolean = False, Optional decimalPlaces As Integer = 2, Optional ByRef retUpdated As Boolean = False, Optional ByVal withUnits As Boolean = False) As String
        Dim txt As String
        retUpdated = False
        doc = elem.Document
        If reportNotFound = True Then
            GetSetParVal = "NotFound"
        End If
        ' Index 0 is the label used for a false Yes/No value and index 1 for a true one.
        If asYesNo Is Nothing Then asYesNo = {"0", "1"}

        txt = ""
        If Not para Is Nothing Then
            Select Case para.StorageType
                Case StorageType.Double
                    ' AsValueString formats the number with the document's units. When it returns
                    ' Nothing and withUnits is set, the raw AsString is tried instead.
                    txt = para.AsValueString()
                    If txt Is Nothing Then
                        'try as native
                        If withUnits Then
                            txt = para.AsString()
                        End If
                    Else
                        ' Assigning the Double to a String gives the raw value in Revit internal
                        ' units, so a length reads in feet, for example "3" rather than the
                        ' formatted text.
                        txt = para.AsDouble
                    End If
                    ' The NoOverwrite flag only guards this Double branch and the String branch.
                    ' The ElementId and Integer branches write regardless of it.
                    If NoOverwrite = False And Not txt Is Nothing Then
                        If newValue <> "NotSet" And Not para.IsReadOnly And txt <> newValue Then
                            Try
                                ' Values that differ only as text but convert to nearly the same
                                ' decimal feet skip the write and jump straight to the re-read. If
                                ' either conversion throws, the exception is swallowed and the
                                ' write is attempted anyway.
                                If Math.Abs(ExtensionsModule.feetToDecimalFeet(txt) - ExtensionsModule.feetToDecimalFeet(newValue)) < 0.0001 Then
                                    GoTo endsetdouble
                                End If
                            Catch ex As Exception

                            End Try
                            Try
                                If NativeVal = True Then
                                    para.Set(CDbl(newValue))
                                Else
                                    ' Commas are stripped before parsing, so "1,250" is passed as
                                    ' "1250". A false return is only logged, and retUpdated is
                                    ' still set below.
                                    Dim ret = para.SetValueString(newValue.Replace(",", ""))
                                    If Not ret Then writeLog("Failed to setvaluestring for Double parameter using: " & newValue, "", False, False, False, False, False, False)
                                End If
                                retUpdated = True
                            Catch ex As Exception
                                GetSetParVal = "Failed"
                                Exit Function
                            End Try
                        End If
                        'force native value copied to field cleanly.
endsetdouble:
                        ' The value is re-read after any write or skipped write so the returned
                        ' text matches what Revit stored. Because this sits inside the NoOverwrite
                        ' test, a NoOverwrite read keeps the raw AsDouble text from above.
                        If NativeVal = True Then
                            txt = para.AsDouble
                        Else
                            txt = para.AsValueString()
                            If txt Is Nothing Then
                                ' The integer 0 is converted implicitly, so the text returned is
                                ' "0".
                                txt = 0
                            End If
                        End If
                    End If
                Case StorageType.ElementId
                    Dim i As ElementId = para.AsElementId
                    ' Ids of -1 or above are treated as ordinary or empty references. Ids below -1
                    ' fall through to the category lookup in the Else.
                    If i.IntegerValue >= -1 Then
                        Try
                            If i.IntegerValue > -1 Then
                                ' An id whose element cannot be fetched raises here. The exception
                                ' is logged and txt stays empty.
                                txt = doc.GetElement(i).Name
                            Else
                                txt = ""
                            End If
                        Catch ex As Exception
                            writeLog(ex.Message & ex.StackTrace, "", False, False, False, False, False, False)
                        End Try

                        If newValue <> "NotSet" And Not para.IsReadOnly And txt <> newValue Then
                            ' A newValue of "-1" or blank text clears the reference instead of
                            ' looking anything up.
                            If newValue = "-1" Or String.IsNullOrWhiteSpace(newValue) Then
                                Try
                                    para.Set(ElementId.InvalidElementId)
                                    txt = ""
                                    retUpdated = True
                                Catch ex As Exception
                                    GetSetParVal = "Failed"
                                    Exit Function
                                End Try
                            Else
                                Dim testElem = doc.GetElement(i)
                                Dim newElementId As ElementId
                                ' Numeric text is taken as an element id. Any other text is passed
                                ' as a name to getsetElementIdbyTypeandName with an empty type. If
                                ' the numeric lookup finds nothing, newElementId is left as
                                ' Nothing.
                                If IsNumeric(newValue) Then
                                    Dim test = myGetElement(New ElementId(CInt(newValue)), doc)
                                    If test IsNot Nothing Then
                                        newElementId = test.Id
                                    End If
                                Else
                                    newElementId = getsetElementIdbyTypeandName("", newValue, doc, False)
                                End If
                                ' An exception from either the Set call or the name lookup of the
                                ' new element returns "Failed".
                                Try
                                    para.Set(newElementId)
                                    txt = doc.GetElement(newElementId).Name
                                    retUpdated = True
                                Catch ex As Exception
                                    GetSetParVal = "Failed"
                                    Exit Function
                                End Try
                            End If
                        End If
                    Else
                        ' Here the method returns the category name when getCatbyID finds one,
                        ' otherwise the id's digits. It exits at once, so no write is attempted.
                        Dim cat As Category = getCatbyID(i.IntegerValue, doc)
                        If cat IsNot Nothing Then
                            GetSetParVal = cat.Name
                        Else
                            GetSetParVal = i.IntegerValue.ToString
                        End If
                        Exit Function
                    End If

                Case StorageType.Integer
                    Dim testint = para.AsInteger
                    ' Parameters whose name contains "color" (case-insensitive) are shown through
                    ' Int2RGB with ":" as the separator.
                    If InStr(LCase(para.Definition.Name), "color") Then
                        txt = Int2RGB(para.AsInteger.ToString, ":", Nothing)
                    Else
                        txt = para.AsInteger.ToString
                    End If

                    Dim isYN As Boolean = False
                    ' For Yes/No parameters, isYN blocks the write when isTrue judges the stored
                    ' text and newValue alike.
                    If para.Definition.GetDataType.Equals(SpecTypeId.Boolean.YesNo) Then
                        If isTrue(txt) = isTrue(newValue) Then
                            isYN = True
                        End If
                    End If

                    If newValue <> "NotSet" And Not para.IsReadOnly And txt <> newValue And Not isYN Then
                        If InStr(newValue, ":") > 0 And InStr(LCase(para.Definition.Name), "color") > 0 Then
                            'try to set color
                            para.Set(RGB2Int(newValue, ":"))
                        ElseIf InStr(newValue, "_") > 0 And InStr(LCase(para.Definition.Name), "color") > 0 Then
                            'try to set color
                            para.Set(RGB2Int(newValue, "_"))
                        ElseIf para.Definition.GetDataType.Equals(SpecTypeId.String.Text) Or para.Definition.GetDataType.Equals(SpecTypeId.Boolean.YesNo) Then
                            ' The numeric result is converted back to the String newValue as "1"
                            ' or "0" before CInt.
                            If isTrue(newValue) Then
                                newValue = 1
                            Else
                                newValue = 0
                            End If
                            Try
                                para.Set(CInt(newValue))
                            Catch ex As Exception
                                retUpdated = False
                                GetSetParVal = "Failed"
                                Exit Function
                            End Try
                        Else
                            Try
                                ' Non-numeric text makes CInt throw, which returns "Failed".
                                para.Set(CInt(newValue))
                            Catch ex As Exception
                                retUpdated = False
                                GetSetParVal = "Failed"
                                Exit Function
                            End Try
                        End If
                        ' After any successful write, txt holds the plain stored integer,
                        ' including for colour parameters.
                        txt = para.AsInteger.ToString
                        retUpdated = True
                    End If
                    If para.Definition.GetDataType = SpecTypeId.Boolean.YesNo And Not asYesNo Is Nothing Then
                        Try
                            ' txt = 1 compares numerically through implicit conversion. If that
                            ' conversion or the array index fails, the Catch leaves txt as it was.
                            If txt = 1 Then
                                txt = asYesNo(1)
                            Else
                                txt = asYesNo(0)
                            End If
                        Catch

                        End Try
                    End If
                Case StorageType.String
                    txt = para.AsString
                    ' With NoOverwrite set, only an empty value is written. A Nothing from
                    ' AsString also compares equal to "" in Visual Basic.
                    If NoOverwrite = False Or txt = "" Then
                        If newValue <> "NotSet" And Not para.IsReadOnly And txt <> newValue Then
                            Try
                                Dim retVal = para.Set(newValue)
                                ' A False return from Set is treated as a failure. A message box
                                ' is shown only when Command.debugAr is on.
                                If retVal = False Then
                                    If Command.debugAr Then MsgBox("Failed to set " & para.Definition.Name & " to " & newValue)
                                    GetSetParVal = "Failed"
                                    Exit Function
                                Else
                                    txt = newValue
                                    retUpdated = True
                                End If
                            Catch ex As Exception
                                GetSetParVal = "Failed"
                                Exit Function
                            End Try
                        End If
                    End If
                ' StorageType.None and any other storage type return this fixed text and are never
                ' written.
                Case Else
                    txt = "Unexposed parameter."
            End Select
            GetSetParVal = txt
            Exit Function
        End If
        ' This is reached only when para is Nothing, so reportNotFound alone decides between
        ' "NotFound" and an empty string.
        If reportNotFound = True Then
            GetSetParVal = "NotFound"
        Else
            GetSetParVal = ""
        End If

        Exit Function

    End Function

End Class
