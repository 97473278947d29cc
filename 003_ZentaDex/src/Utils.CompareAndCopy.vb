' Compares and copies Revit data: parameter sets, keyed string lists, element and sheet parameters
' and schedule fields, plus helpers that count elements per category, create an isometric 3D view
' and build colour override settings. The comparison functions turn parameters into keyed text
' lists through ListPars and report each difference as a text line or a list entry. The copy
' functions read each writable source parameter as text through GetSetParVal, optionally rewrite
' the text (find/replace, room number and name swap, view name swap in sheet names) and write it
' to the target. They return a log string that uses "{" and "}" as separators. copySchedule opens
' its own transaction only when the document is not already modifiable.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports System.Management
Imports System.Security.Cryptography
Imports System.Math
Imports OL = BrightIdeasSoftware.OLVColumn

Imports ZentaDex.MyWindowUtils
Imports ZentaDex.ViewUtils

Partial Public Class Utils
    ''' <summary>
    ''' Overwrites retFailure at entry. Returns True with "Parameters match." or False with a
    ''' tab-indented report, in which pars1 is reported as FROM and pars2 as TO.
    ''' </summary>
    Public Shared Function compareParameterSets(pars1 As ParameterSet, pars2 As ParameterSet, ByRef retFailure As String, Optional ignoreName As Boolean = False, Optional isStruct As Boolean = True) As Boolean
        retFailure = ""
        If pars1 Is Nothing OrElse pars2 Is Nothing Then
            retFailure = "Missing parameter set"
            Return False
        End If
        ' Each set is flattened to one string, so identical sets skip all the per-key work below.
        Dim parsStr1 As String = ListPars(pars1, "", True, False, False, Nothing, ",", False, "}", False, Nothing, False)
        Dim parsStr2 As String = ListPars(pars2, "", True, False, False, Nothing, ",", False, "}", False, Nothing, False)
        Dim extraStr As String = ""
        If parsStr1 <> parsStr2 Or String.IsNullOrWhiteSpace(extraStr) = False Then
            Dim parsList1 As SortedList(Of String, String) = ListPars(pars1, "", True, False, False, Nothing, ",", False, "}", True, Nothing, False)
            Dim parsList2 As SortedList(Of String, String) = ListPars(pars2, "", True, False, False, Nothing, ",", False, "}", True, Nothing, False)
            ' Drops the property set name from both lists, so two sets that differ only in name
            ' still compare equal. A failure here is swallowed, so the comparison continues.
            If ignoreName Then
                Try
                    parsList1.Remove(wrap("Property Set Name", False, False, ","))
                    parsList2.Remove(wrap("Property Set Name", False, False, ","))
                Catch ex As Exception
                End Try
            End If
            ' The same filter is applied to both lists, chosen by isStruct, so parameters it
            ' strips never produce a difference.
            If isStruct Then
                removeJunkStructPars(parsList1)
                removeJunkStructPars(parsList2)
            Else
                removeJunkThermalPars(parsList1)
                removeJunkThermalPars(parsList2)
            End If
            ' Builds the union of keys. The ContainsKey check is needed because SortedList.Add
            ' throws on a duplicate key.
            Dim allKeys As New SortedList(Of String, String)
            For i As Integer = 0 To parsList1.Count - 1
                allKeys.Add(parsList1.ElementAt(i).Key, "")
            Next
            For i As Integer = 0 To parsList2.Count - 1
                Dim key As String = parsList2.ElementAt(i).Key
                If allKeys.ContainsKey(key) = False Then allKeys.Add(key, "")
            Next
            For i As Integer = 0 To allKeys.Count - 1
                Dim key As String = allKeys.ElementAt(i).Key
                ' Skips any key containing "ategory", which matches both "Category" and "category"
                ' and any longer name holding either.
                If key.Contains("ategory") Then Continue For
                Dim indx1 As Integer = parsList1.IndexOfKey(key)
                Dim indx2 As Integer = parsList2.IndexOfKey(key)
                ' For example, a key that only pars2 has gives indx1 = -1 and is reported as
                ' missing from FROM.
                If indx1 < 0 Then
                    retFailure &= vbTab & "Parameter does not exist in FROM element: " & wrap(key, False, False, ",") & vbCrLf
                ElseIf indx2 < 0 Then
                    retFailure &= vbTab & "Parameter does not exist in TO element: " & wrap(key, False, False, ",") & vbCrLf
                Else
                    Dim val1 As String = parsList1.ElementAt(indx1).Value
                    Dim val2 As String = parsList2.ElementAt(indx2).Value
                    If val1 <> val2 Then
                        retFailure &= vbTab & "Differing values for: " & wrap(key, False, False, ",") & " - " & wrap(val1, False, False, ",") & " <> " & wrap(val2, False, False, ",") & vbCrLf
                    End If
                End If
            Next
            ' If only skipped or filtered keys differed, the report stays empty and the function
            ' falls through to a match even though the flattened strings differed.
            If String.IsNullOrWhiteSpace(retFailure) = False Then
                retFailure = "Parameter sets differ from each other" & vbCrLf & retFailure
                Return False
            End If
        End If
        retFailure = vbTab & "Parameters match."
        Return True
    End Function
    '''    <summary>
    '''   compare pars to parsmap, in theory they should be the same. if not, look out
    '''  </summary>
    Public Shared Function compareParstoParsMap(e As Element) As String
        ' Keys are built as name:id:value, and each entry of Parameters is sorted into intsectd
        ' when ParametersMap gave the same key, otherwise into notInSet. SortedList.Add throws
        ' ArgumentException if two parameters produce the same key.
        Dim pmapd As New SortedList(Of String, Parameter)
        Dim parsd As New SortedList(Of String, Parameter)
        Dim intsectd As New SortedList(Of String, Parameter)
        Dim notInSet As New SortedList(Of String, Parameter)
        For Each p As Parameter In e.ParametersMap
            pmapd.Add(p.Definition.Name & ":" & p.Id.ToString & ":" & myParVal(p), p)
        Next
        For Each p As Parameter In e.Parameters
            Dim str As String = p.Definition.Name & ":" & p.Id.ToString & ":" & myParVal(p)
            parsd.Add(str, p)
            If pmapd.ContainsKey(str) Then
                intsectd.Add(str, p)
            Else
                notInSet.Add(str, p)
            End If
        Next
        Return Nothing
    End Function
    '''<summary>
    '''   compare two sorted lists and return the entries whose values differ or that only one list holds
    ''' </summary><param name="IgnoreGUID">GUID (from IFC) values will be set later and be different, so ignore them
    '''</param>
    Public Shared Function compareSortedLists(l1 As SortedList(Of String, String), l2 As SortedList(Of String, String), Optional IgnoreGUID As Boolean = True) As SortedList(Of String, String)
        ' Keys with differing values map to "l1value{l2value", and keys held by one list only map
        ' to that list's value. For example, l1 {A:1} and l2 {A:2, B:x} give {A:"1{2", B:"x"}.
        Dim retD As New SortedList(Of String, String)

        For i As Integer = 0 To l1.Count - 1
            Dim kvp As KeyValuePair(Of String, String) = l1.ElementAt(i)
            ' The empty Then branch skips keys containing "GUID". String.Contains is case
            ' sensitive, so a key holding "guid" is still compared.
            If IgnoreGUID = True And kvp.Key.Contains("GUID") Then
            Else
                If l2.ContainsKey(kvp.Key) Then
                    ' Leading colons are ignored, so "::5" and "5" count as equal.
                    If l2(kvp.Key).TrimStart(":") <> kvp.Value.TrimStart(":") Then
                        retD.Add(kvp.Key, kvp.Value & "{" & l2(kvp.Key))
                    End If
                Else
                    retD.Add(kvp.Key, kvp.Value)
                End If
            End If
        Next

        ' The second pass adds only keys missing from l1. Keys held by both lists were handled in
        ' the first pass, so no Add here can clash.
        For i As Integer = 0 To l2.Count - 1
            Dim kvp As KeyValuePair(Of String, String) = l2.ElementAt(i)
            If IgnoreGUID = True And kvp.Key.Contains("GUID") Then Continue For
            If l1.ContainsKey(kvp.Key) Then
            Else
                retD.Add(kvp.Key, kvp.Value)
            End If
        Next

        Return retD
    End Function
    ''' <summary>
    ''' Walks the writable parameters of frmEle, reading each value as text, skipping excluded
    ''' names, rewriting the text, and writing it to toEle only when the target's current text
    ''' differs. The returned log lists only the values actually written.
    ''' </summary>
    Public Shared Function copyPars(frmEle As Element, ByRef toEle As Element, Optional findStr As String = "", Optional newStr As String = "", Optional frmroom As Room = Nothing, Optional toRoom As Room = Nothing, Optional excludeName As Boolean = False, Optional excludeNumber As Boolean = False, Optional excludeLimit As Boolean = True) As String
        If frmEle Is Nothing Then Return "No Element to Copy parameters from"
        Dim retstr As String = ""
        For Each par As Parameter In frmEle.Parameters
            If par.IsReadOnly Then Continue For
            Dim paramName As String = par.Definition.Name
            If par.Definition Is Nothing OrElse String.IsNullOrEmpty(par.Definition.Name) Then Continue For
            Dim toParVal As String = GetSetParVal(frmEle, par.Definition.Name, "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
            ' The sheet number is never copied, and the sheet name is skipped when excludeName is
            ' set.
            If par.Id.IntegerValue = BuiltInParameter.SHEET_NUMBER Then Continue For
            If par.Id.IntegerValue = BuiltInParameter.SHEET_NAME And excludeName Then Continue For
            ' Exclusion is by lowercase substring of the parameter name. For example, "Upper
            ' Limit" contains "limit" and is skipped, because excludeLimit defaults to True.
            If par.Definition.Name.ToLower.Contains("number") And excludeNumber Then Continue For
            If par.Definition.Name.ToLower.Contains("name") And excludeName Then Continue For
            If par.Definition.Name.ToLower.Contains("limit") And excludeLimit Then Continue For
            If toParVal Is Nothing Then Continue For
            ' Replacement runs only when both strings are non-blank, so a blank newStr cannot be
            ' used to delete text.
            If String.IsNullOrWhiteSpace(findStr) = False And String.IsNullOrWhiteSpace(newStr) = False Then
                toParVal = toParVal.Replace(findStr, newStr)
            End If
            ' toRoom must be given whenever frmroom is. The number is replaced first, then the
            ' name. For example, "101 Kitchen" copied from room 101 Kitchen to room 102 Office
            ' becomes "102 Office".
            If frmroom IsNot Nothing Then
                toParVal = toParVal.Replace(frmroom.Number, toRoom.Number)
                toParVal = toParVal.Replace(frmroom.Parameter(BuiltInParameter.ROOM_NAME).AsString, toRoom.Parameter(BuiltInParameter.ROOM_NAME).AsString)
            End If
            ' Comparing with the target's current text avoids rewriting unchanged values and keeps
            ' the log to real changes.
            If GetSetParVal(toEle, paramName, "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False) <> toParVal Then
                retstr &= "Parameter value set for{" & paramName & "{value{" & toParVal & "}"
                GetSetParVal(toEle, paramName, toParVal, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
            End If
        Next
        Return retstr
    End Function

    ''' <summary>
    ''' Inserts into tos every field of frm that tos lacks, at the index the field has in frm. It
    ''' returns False only when tos is Nothing; otherwise it returns True or lets an exception
    ''' propagate.
    ''' </summary>
    Public Shared Function copySchedule(frm As ViewSchedule, ByRef tos As ViewSchedule) As Boolean
        If tos Is Nothing Then Return False
        Dim t As New Transaction(tos.Document, "CopySchedule")
        Dim IsDocMod As Boolean = False

        ' When the caller already has a transaction open, the inserts join it and nothing is
        ' committed here.
        If tos.Document.IsModifiable Then
        Else
            t.Start()
            IsDocMod = True
        End If

        Dim tosdef As ScheduleDefinition = tos.Definition

        Dim frmdef As ScheduleDefinition = frm.Definition
        Dim schfields As IList(Of SchedulableField) = frmdef.GetSchedulableFields

        Try
        ' Disposing a started but uncommitted Revit transaction rolls it back, so an exception
        ' from InsertField undoes the inserts made by this call.
        For i As Integer = 0 To frmdef.GetFieldCount - 1
            Dim sf As ScheduleField = frmdef.GetField(i)
            Dim schfield As SchedulableField = sf.GetSchedulableField

            If viewScheduleHasField(tos, schfield) Then Continue For
            tosdef.InsertField(schfield, frmdef.GetFieldIndex(sf.FieldId))
        Next

        If IsDocMod Then
            t.Commit()

        End If
        Finally
            t.Dispose()
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Copies writable sheet parameters from frmSheet to toSheet. The sheet number goes through a
    ''' collision loop unless forceIdentical is set. The sheet name gets a view-name swap when each
    ''' sheet holds exactly one view.
    ''' </summary>
    Public Shared Function copySheetPars(frmSheet As ViewSheet, toSheet As ViewSheet, Optional findStr As String = "", Optional newStr As String = "", Optional frmroom As Room = Nothing, Optional toRoom As Room = Nothing, Optional excludeName As Boolean = False, Optional forceIdentical As Boolean = False, Optional excludeNumber As Boolean = False) As String
        Dim retstr As String = ""

        ' A view is kept only when its sheet holds exactly one. Otherwise it stays Nothing, and
        ' the sheet name falls back to the find/replace rule.
        Dim vonfrmSheetlist As List(Of View) = getViewsonSheets(frmSheet, True)
        Dim vonfrmSheet As View = Nothing
        If vonfrmSheetlist.Count = 1 Then vonfrmSheet = vonfrmSheetlist.First
        Dim vontoSheetlist As List(Of View) = getViewsonSheets(toSheet, True)
        Dim vontoSheet As View = Nothing
        If vontoSheetlist.Count = 1 Then vontoSheet = vontoSheetlist.First
        Dim toParVal As String

        For Each par As Parameter In frmSheet.Parameters

            If par.IsReadOnly Then Continue For

            Dim paramName As String = par.Definition.Name
            toParVal = GetSetParVal(frmSheet, paramName, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            If par.Id.IntegerValue = BuiltInParameter.SHEET_NUMBER And forceIdentical = False Then
                If excludeNumber = True Then Continue For
                ' Looks up the number in the target document and stops once no sheet, or only
                ' toSheet itself, holds it. Otherwise it derives a candidate with incMixedNoAlpha.
                ' It loops on the candidate while another sheet holds it; in any other case it
                ' writes the candidate to toSheet and moves to the next parameter.
                While True
                    Dim SheetWithSameNumber As ViewSheet = getSheetByNumber(toParVal, toSheet.Document, Nothing, True)
                    If SheetWithSameNumber Is Nothing OrElse SheetWithSameNumber.Id.Equals(toSheet.Id) Then
                        Exit While
                    End If
                    Dim newname As String = incMixedNoAlpha(toParVal, 1, True, Nothing)
                    Dim newSheetWithSameNumber As ViewSheet = getSheetByNumber(newname, toSheet.Document, Nothing, True)
                    If newSheetWithSameNumber IsNot Nothing AndAlso newSheetWithSameNumber.Id.Equals(toSheet.Id) = False And toParVal <> newname Then
                        toParVal = newname
                    Else
                        GetSetParVal(toSheet, paramName, newname, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        retstr &= "Renumbering sheet from{" & toParVal & "{to{" & newname & "}"
                        ' Continue For inside the While moves to the next parameter, so the write
                        ' after the loop is skipped.
                        Continue For
                    End If
                End While
                'YES FROM NOW ON IT IS THE SAME SHEET
                GetSetParVal(toSheet, paramName, toParVal, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                retstr &= "Renumbering sheet from{" & toParVal & "{to{" & toParVal & "}"
            ElseIf par.Id.IntegerValue = BuiltInParameter.SHEET_NAME And excludeName Then
                Continue For
            Else
                ' The log entry is opened before the null check, so a Nothing value still leaves
                ' an entry with an empty value.
                retstr &= "Copying parameter value for{" & paramName & "{value{" & toParVal & "{"
                If toParVal Is Nothing Then
                    retstr &= "}"
                    Continue For
                End If
                ' With one view on each sheet, the source view name inside the sheet name is
                ' replaced by the target view name, and find/replace is not applied to the name.
                ' For example, "Plan Level 1" with views "Level 1" and "Level 2" becomes "Plan
                ' Level 2".
                If vonfrmSheet IsNot Nothing AndAlso par.Id.IntegerValue = BuiltInParameter.SHEET_NAME AndAlso vontoSheet IsNot Nothing Then
                    If toParVal.Contains(vonfrmSheet.Name) Then toParVal = toParVal.Replace(vonfrmSheet.Name, vontoSheet.Name)
                Else
                    If String.IsNullOrWhiteSpace(findStr) = False And String.IsNullOrWhiteSpace(newStr) = False Then
                        toParVal = toParVal.Replace(findStr, newStr)
                    End If
                End If
                If frmroom IsNot Nothing Then
                    toParVal = toParVal.Replace(frmroom.Number, toRoom.Number)
                    toParVal = toParVal.Replace(frmroom.Parameter(BuiltInParameter.ROOM_NAME).AsString, toRoom.Parameter(BuiltInParameter.ROOM_NAME).AsString)
                End If
                retstr &= toParVal & "}"
                ' A parameter named "None" is logged but never written.
                If paramName = "None" Then Continue For
                GetSetParVal(toSheet, paramName, toParVal, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            End If
        Next
        Return retstr

    End Function

    ''' <summary>
    ''' Collects the ids of non-type elements in every view of the active document, without
    ''' duplicates. It then counts them per category name, and elements with no category are counted
    ''' under the owner family's category. This reads OwnerFamily, so the active document must be a
    ''' family document.
    ''' </summary>
    Public Shared Function countElementsUsingCategory() As SortedList
        Dim els As IList(Of Element) = (New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(View)).WhereElementIsNotElementType.ToElements)

        Dim elsingeo As IList(Of ElementId) = New List(Of ElementId)
        For Each view As View In els
            Dim alllinesingeo As IList(Of ElementId) = (New FilteredElementCollector(MYactiveDoc.doc, view.Id).WhereElementIsNotElementType.ToElementIds)
            For Each lid As ElementId In alllinesingeo
                ' List.Contains is a linear scan, so this deduplication grows quadratically with
                ' the number of elements.
                If elsingeo.Contains(lid) = False Then elsingeo.Add(lid)
            Next
        Next

        Dim ownercat As Category = MYactiveDoc.doc.OwnerFamily.FamilyCategory

        Dim countedlines As New SortedList
        For Each eid As ElementId In elsingeo
            Dim cat As String = ownercat.Name
            Dim elscat As Category = MYactiveDoc.doc.GetElement(eid).Category
            If elscat IsNot Nothing Then cat = elscat.Name
            ' Counts are stored as strings. For example, "3" is read back as the Integer 3,
            ' incremented to 4 and stored again as "4".
            If countedlines.Contains(cat) Then
                Dim indx As Integer = countedlines.IndexOfKey(cat)
                Dim val As Integer = countedlines.GetByIndex(indx)
                val += 1
                countedlines.SetByIndex(indx, val.ToString)
            Else
                countedlines.Add(cat, "1")
            End If
        Next
        Return countedlines
    End Function
    ''' <summary>
    ''' Uses the first ViewFamilyType whose family is ThreeDimensional. First throws
    ''' InvalidOperationException when the document has no such type.
    ''' </summary>
    Public Shared Function create3d(Optional doc As Document = Nothing) As Object
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim vftCollector As FilteredElementCollector = New FilteredElementCollector(doc).OfClass(GetType(ViewFamilyType))
        Dim vftypes = From elem In vftCollector
                      Let vftype = TryCast(elem, ViewFamilyType)
                      Where vftype.ViewFamily = ViewFamily.ThreeDimensional
                      Select vftype
        Dim b As View = View3D.CreateIsometric(doc, vftypes.First.Id)
        myClearTemplate(b)
        Return CType(b, View3D)
    End Function

    ''' <summary>
    ''' Returns sets*subitems settings in set-major order, so entry i belongs to set i \ subitems.
    ''' </summary>
    Public Shared Function createOverrideGraphicsSet(sets As Integer, subitems As Integer) As List(Of OverrideGraphicSettings)
        Dim retcolors As New List(Of OverrideGraphicSettings)
        Dim ColorList As New List(Of Color)
        For sets2 As Integer = 0 To sets - 1
            Dim color1 As Color = getPrimaryColor(sets2)
            For subitems2 As Integer = 0 To subitems - 1
                Dim red As Byte = color1.Red
                Dim green As Byte = color1.Green
                Dim blue As Byte = color1.Blue
                ' Each shade darkens the set's base colour by base/(subitems*2) per step, so the
                ' last shade keeps more than half of each channel. For example, with subitems 4
                ' and red 200 the step is 25, giving 200, 175, 150 and 125.
                Dim newColor As New Color(color1.Red - subitems2 * (color1.Red / (subitems * 2)), color1.Green - subitems2 * (color1.Green / (subitems * 2)), color1.Blue - subitems2 * (color1.Blue / (subitems * 2)))
                ColorList.Add(newColor)
            Next
        Next
        ' If no "Solid fill" pattern is found, element id 3 is tried. If that element is not a
        ' FillPatternElement, TryCast gives Nothing, and only colours and line weights are set.
        Dim fillpatt As FillPatternElement = getFillPatternElementByName("Solid fill", MYactiveDoc.doc, False, CType(2, FillPatternTarget), False, False)
        If fillpatt Is Nothing Then
            fillpatt = TryCast(MYactiveDoc.doc.GetElement(New ElementId(3)), FillPatternElement)
        End If

        For i As Integer = 0 To sets * subitems - 1
            ' Cut and surface patterns share one colour with the cut and projection lines, and
            ' both line weights are fixed at 6.
            Dim ogs As New OverrideGraphicSettings()
            ogs.SetCutForegroundPatternColor(ColorList(i))
            ogs.SetCutBackgroundPatternColor(ColorList(i))
            ogs.SetSurfaceBackgroundPatternColor(ColorList(i))
            ogs.SetSurfaceForegroundPatternColor(ColorList(i))
            If fillpatt IsNot Nothing Then
                ogs.SetCutForegroundPatternId(fillpatt.Id)
                ogs.SetSurfaceForegroundPatternId(fillpatt.Id)
                ogs.SetCutForegroundPatternVisible(True)
                ogs.SetSurfaceForegroundPatternVisible(True)
            End If
            ogs.SetCutLineColor(ColorList(i))
            ogs.SetProjectionLineColor(ColorList(i))
            ogs.SetProjectionLineWeight(6)
            ogs.SetCutLineWeight(6)
            retcolors.Add(ogs)
        Next
        Return retcolors
    End Function

End Class
