' Removes unused materials and families from a Revit document and writes a CSV-style scan report
' for a family document, as part of the ProcessFiles command. Material purging starts from every
' material name that listAllMatsSorted returns, drops each name found to be in use, and deletes
' the rest. Family purging deletes families that have no types, then types that no placed instance
' uses, then families left empty by that. The methods share errlogString as a running log, and
' they use the MYactiveTrans helpers to pause the active transaction around work that must run
' outside it, restarting it under its saved name. The report path writes quoted-path rows to
' scanOutputFile through writelog, and the category rows come from ListCats and
' newGetAllFamilyCats.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Selection
Imports System.IO
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Analysis
Imports System.Linq
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes
Imports ZentaDex.ExtensionsModule

Partial Public Class ProcessFiles
    Implements IExternalCommand

    ''' <summary>
    ''' Uses the keys of both sorted lists as material names. For example, if the listed materials
    ''' are Brick, Glass and Steel and countNestedElements returns the key Glass, then Brick and
    ''' Steel are deleted. An early exit when no materials are listed returns Nothing, not the
    ''' document.
    ''' </summary>
    Private Function DeleteUnusedMaterials(ByRef localDoc As Document) As Document

        Dim LS As String = ""
        Dim unused As New SortedList

        Dim usedMats As New SortedList
        Try
            unused = listAllMatsSorted(localDoc)
            If unused.Count = 0 Then
                Exit Function
            End If

            For i As Integer = 0 To unused.Count - 1
                LS = LS & unused.GetKey(i).ToString & vbCrLf
            Next

        Catch ex As Exception
            ' If listing throws, the assignment never happens, so unused stays the empty list and
            ' nothing below gets deleted.
            MsgBox(ex.Message & ex.StackTrace)
        End Try
        ' The active transaction is stopped around countNestedElements and then restarted under
        ' the name MYactiveTrans.trans still holds, so that call runs with no transaction open.
        Dim redoTrans As Boolean = isTransActive()
        If redoTrans Then
            transStop()
        End If

        Dim usedResult As SortedList = countNestedElements(localDoc, True)

        If redoTrans Then
            transStart(MYactiveTrans.trans.GetName)
        End If
        ' Only keys that match exactly are removed, so a used name missing from unused is ignored.
        For ik As Integer = 0 To usedResult.Count - 1
            Dim cKey As String = CStr(usedResult.GetKey(ik))
            If unused.Contains(cKey) Then
                unused.Remove(cKey)
            End If
        Next
        If unused.Count > 0 Then
            For i As Integer = 0 To unused.Count - 1
                Try
                    Dim MaterialName As String = CStr(unused.GetKey(i))
                    LS = LS & MaterialName & vbCrLf
                    Dim MaterialElement As Material = getsetMat(MaterialName, localDoc, False)
                    ' Delete returns the collection of removed ids, and a non-Nothing result
                    ' counts as success. An exception, such as getsetMat finding no material, is
                    ' swallowed, and that name gets no log entry.
                    If localDoc.Delete(MaterialElement.Id) IsNot Nothing Then
                        errlogString = errlogString & errFiller & " --Material Deleted: " & MaterialName & vbCrLf
                    Else
                        errlogString = errlogString & errFiller & " --Unused Material Not Deleted: " & MaterialName & vbCrLf
                    End If
                Catch ex As Exception

                End Try
            Next
        End If
        Return localDoc
    End Function
    ''' <summary>
    ''' Marks as used any material held in a parameter named exactly "Material" on a non-type
    ''' element, or on a family instance. The rest are deleted in one "ZentaDex" transaction. Returns
    ''' the names it tried to delete, one per line.
    ''' </summary>
    Public Shared Function DeleteUnusedMaterialsold(localDoc As Document, impFile As String) As Object
        ' Presetting the return value makes the early exit below return an empty string instead of
        ' Nothing.
        DeleteUnusedMaterialsold = ""
        Dim LS As String = ""
        Dim LS2 As String = ""
        Dim unused As New SortedList

        Dim usedMats As New SortedList
        Try
            unused = listAllMatsSorted(localDoc)
            If unused.Count = 0 Then
                Exit Function
            End If
            For i As Integer = 0 To unused.Count - 1
                LS = LS & unused.GetKey(i).ToString & vbCrLf
            Next
        Catch ex As Exception
            MsgBox(ex.Message & ex.StackTrace)
        End Try

        Try
            ' A single Try wraps both loops, so any exception, including a failed narrowing of
            ' GetElement's result to Material, silently ends the scan of all remaining elements.
            Dim collector As ICollection(Of Element) = New FilteredElementCollector(localDoc).WhereElementIsNotElementType.ToElements

            If collector.Count > 0 Then
                For Each el As Element In collector
                    Dim ps As ParameterSet = el.Parameters
                    For Each param As Parameter In ps
                        ' Only a parameter whose name is exactly "Material" counts, so parameters
                        ' with other names never mark a material as used.
                        If param.Definition.Name = "Material" Then
                            Dim mat As Material = localDoc.GetElement(param.AsElementId)
                            If mat IsNot Nothing AndAlso unused.ContainsKey(mat.Name) Then
                                LS2 = LS2 & "--3d Item uses: " & mat.Name & ". Removed from the unUsed list" & vbCrLf
                                unused.Remove(mat.Name)
                            End If
                        End If
                    Next
                Next
            End If
        Catch ex As Exception

        End Try

        'now try family instance
        Dim coll2 As List(Of Element) = New FilteredElementCollector(localDoc).OfClass(GetType(FamilyInstance)).ToElements
        Try
            If coll2.Count > 0 Then
                For Each el As FamilyInstance In coll2
                    ' A used name is removed at most once, because ContainsKey guards the Remove.
                    For Each mat As Material In el.myGetMaterials
                        If unused.ContainsKey(mat.Name) Then
                            LS2 = LS2 & "--Family Instance uses: " & mat.Name & ". Removing from the unUsed list" & vbCrLf
                            unused.Remove(mat.Name)
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.StackTrace)
        End Try
        LS = ""
        ' Every deletion runs in one transaction named "ZentaDex", which closes at transStop after
        ' the loop.
        transStart("ZentaDex")
        If unused.Count > 0 Then
            For i As Integer = 0 To unused.Count - 1
                Try
                    ' The name is added to the returned list before Delete runs, so names whose
                    ' deletion throws still appear in the result but get no "Material Deleted" log
                    ' line.
                    LS = LS & unused.GetKey(i).ToString & vbCrLf
                    localDoc.Delete(getsetMat(unused.GetKey(i).ToString, localDoc, False).Id)
                    LS2 = LS2 & "--Material Deleted: " & unused.GetKey(i).ToString & vbCrLf
                Catch ex As Exception

                End Try
            Next
        End If
        transStop()

        writelog(LS2, "")
        Return LS
    End Function


    ''' <summary>
    ''' Runs only on a family document. Each row starts with the quoted path and the family
    ''' category. With vDet False it writes units, an imports warning, types, subcategories and a
    ''' material list. With vDet True it writes parameters, nested element info, material values,
    ''' detailed types and a visibility-level check, and when cbDet3 is set it adds sub-family and
    ''' text-type rows.
    ''' </summary>
    Public Sub listAllFamilyInfo(localDoc As Document, Optional vDet As Boolean = False)

        Dim famMan As FamilyManager = localDoc.FamilyManager

        If (localDoc.IsFamilyDocument) Then
            Dim rst As String
            ' Set before the helpers below that take no document argument, such as importsCount
            ' and the detail-level checks.
            MYactiveFam.famDoc = localDoc

            ' For example, a chair family at D:\lib\Chair.rfa in Furniture gives the prefix
            ' "D:\lib\Chair.rfa",Furniture.
            rst = """" & localDoc.PathName.ToString & """" & "," & localDoc.OwnerFamily.FamilyCategory.Name.ToString
            writelog(rst, scanOutputFile, False, False, True)
            If Not vDet Then
                writelog(rst & ",Units," & getsetProjectUnits & vbCrLf, scanOutputFile, False, False, True)
                If importsCount() Then
                    writelog(rst & ",WARNING: IMPORTS detected" & vbCrLf, scanOutputFile, False, False, True)
                End If
            End If
            Application.DoEvents()

            If vDet Then
                writelog(ListParsforCSV(localDoc.OwnerFamily.Parameters, rst & ",Parameters,"), scanOutputFile, False, False, True)
            End If
            Application.DoEvents()

            If Not vDet Then
                writelog(listFamilyTypes(localDoc, rst & ",Type,", False, cbDetNull), scanOutputFile, False, False, True)
            End If
            Dim cats As CategoryNameMap = localDoc.OwnerFamily.FamilyCategory.SubCategories
            Application.DoEvents()
            If Not vDet Then
                ' simple is True here, so ListCats writes the subcategory rows. The vDet branch
                ' passes False and gets nested element info instead.
                writelog(ListCats(cats, localDoc, rst, True, True), scanOutputFile, False, False, True)
            Else
                writelog(ListCats(cats, localDoc, rst, True, False), scanOutputFile, False, False, True)
            End If
            Application.DoEvents()
            If Not vDet Then
                writelog(listMats(localDoc, 0, rst & ",Material,"), scanOutputFile, False, False, True)
            Else
                writelog(listMats(localDoc, 2, rst & ",Material Values,"), scanOutputFile, False, False, True)
            End If
            Application.DoEvents()
            If vDet Then
                writelog(listFamilyTypes(localDoc, rst & ",Detailed Type,", vDet, cbDetNull), scanOutputFile, False, False, True)
                ' VB's Or evaluates both checks, and either one being true writes True.
                If chkDetailLevels(Nothing) Or chkDetailLevelsView(Nothing) Then
                    writelog(rst & ",Visibility Levels,True" & vbCrLf, scanOutputFile, False, False, True)
                Else
                    writelog(rst & ",Visibility Levels,WARNING: No use of Visibility Levels" & vbCrLf, scanOutputFile, False, False, True)
                End If
                Application.DoEvents()
                If cbDet3 Then
                    Dim ecf As ElementClassFilter = New ElementClassFilter(GetType(FamilySymbol))
                    Dim FEC As FilteredElementCollector = New FilteredElementCollector(localDoc)
                    FEC.WherePasses(ecf)
                    Dim symCollector As ICollection(Of Element) = FEC.ToElements
                    For Each tele As FamilySymbol In symCollector
                        Dim subFam As String = rst & ",Sub Family," & wrap(tele.Category.Name, True, False) & wrap(tele.Family.Name, True, False) & wrap(tele.Name, False, False)

                        writelog(subFam, scanOutputFile, False, False, True)
                        ' cbDet4 only applies inside the cbDet3 block, adding a parameter row set
                        ' for each family symbol.
                        If cbDet4 Then
                            writelog(ListParsforCSV(tele.Parameters, subFam & ",", True), scanOutputFile, False, False, True)
                        End If

                    Next
                    Application.DoEvents()
                    Dim tmp As String = rst & ",System Family Parameter," & wrap("TextElementType", False, False)
                    writelog(exportTypes("TextElementType", tmp, Nothing), scanOutputFile, False, False, True)
                End If
            End If

        Else
            ' A document that is not a family document is logged to both the scan file and
            ' errlogString, and nothing else is written.
            writelog(localDoc.PathName.ToString & " : is not family file", scanOutputFile, False, False, True)
            errlogString = errlogString & errFiller & "Not a family file: " & localDoc.PathName & vbCrLf
        End If
    End Sub
    ''' <summary>
    ''' Builds the category set in stages: visible built-in categories, then the owner family's
    ''' subcategories, then "Detail Items", then one pass that adds the parents and subcategories of
    ''' whatever is present at that point.
    ''' </summary>
    Private Function newGetAllFamilyCats(localdoc As Document) As CategorySet
        Dim cats As CategorySet = getAllBuiltinCatsVis(True, localdoc, False)

        For Each existingCategory As Category In localdoc.OwnerFamily.FamilyCategory.SubCategories
            If Not cats.Contains(existingCategory) Then
                cats.Insert(existingCategory)
            End If
        Next

        Dim DNL = localdoc.Settings.Categories.Item("Detail Items")
        If DNL IsNot Nothing Then
            cats.Insert(DNL)
        End If

        ' The loop runs over a fixed copy while cats grows. As a result, a parent added in this
        ' pass does not have its own subcategories expanded.
        Dim catSnapshot As New List(Of Category)
        For Each c As Category In cats
            catSnapshot.Add(c)
        Next
        For Each caty As Category In catSnapshot
            If caty.Parent IsNot Nothing Then
                If Not cats.Contains(caty.Parent) Then
                    cats.Insert(caty.Parent)
                End If
            End If

            If caty.SubCategories.Size > 0 Then
                For Each scaty As Category In caty.SubCategories
                    If Not cats.Contains(scaty) Then
                        cats.Insert(scaty)
                    End If
                Next
            End If
        Next
        Return cats
    End Function

    ''' <summary>
    ''' With simple False it returns nested element rows, unsorted, and the transaction is paused as
    ''' in DeleteUnusedMaterials. With simple True it returns one row for the family category plus
    ''' one row per category from newGetAllFamilyCats, sorted by sortListNumeric.
    ''' </summary>
    Private Function ListCats(ByVal nMap As CategoryNameMap, ByRef localDoc As Document, Optional ByVal preFix As String = "", Optional chkANZRS As Boolean = True, Optional simple As Boolean = False) As Object
        Dim res As String = ""
        If Not simple Then
            'nested instances
            Dim Nested As SortedList
            Dim redoTrans As Boolean = isTransActive()
            If redoTrans Then
                transStop()
            End If

            Nested = nestedElementInfo(localDoc)

            If redoTrans Then
                transStart(MYactiveTrans.trans.GetName)
            End If

            For i As Integer = 0 To Nested.Count - 1
                res = res & preFix & "|" & Nested.GetByIndex(i).ToString & vbCrLf
            Next
            ' The replacement covers the whole text, so any "|" inside the values from
            ' nestedElementInfo also becomes a comma.
            res = res.Replace("|", ",")

            Return res
        End If

        Try
            preFix = preFix & ",Subcategory,"
            Dim cat As Category = localDoc.OwnerFamily.FamilyCategory
            Dim rst As String = preFix
            ' Built-in categories have negative ids, so their rows are tagged
            ' "Subcategory:BuiltIn".
            If cat.Id.IntegerValue < 0 Then
                rst = preFix.Replace("Subcategory", "Subcategory:BuiltIn")
            End If
            res = res & rst & """" & cat.Name & """" & vbCrLf

            Dim anycats As CategorySet = newGetAllFamilyCats(localDoc)
            If anycats Is Nothing OrElse anycats.Size = 0 Then
                res = res & preFix & "No SubCategories" & vbCrLf
            Else
                For Each anycat As Category In anycats
                    rst = preFix
                    If anycat.Id.IntegerValue < 0 Then
                        rst = preFix.Replace("Subcategory", "Subcategory:BuiltIn")
                    End If
                    ' A subcategory is written as "Parent:Child", which keeps same-named children
                    ' of different parents apart.
                    If anycat.Parent IsNot Nothing Then
                        res = res & rst & """" & anycat.Parent.Name & ":" & anycat.Name & """"
                    Else
                        res = res & rst & """" & anycat.Name & """"
                    End If
                    res = res & vbCrLf
                Next
            End If
        Catch ex As Exception
            ' On error the rows built so far are still sorted and returned, and the message goes
            ' into errlogString without errFiller.
            errlogString = errlogString & ex.Message & vbCrLf & ex.StackTrace & vbCrLf

        End Try

        Return sortListNumeric(res)
    End Function

    ''' <summary>
    ''' Looks for a loaded family whose name equals the name getFileNameOrPath derives from the
    ''' document path, and acts only on the first match. With rename it appends "_nested" and
    ''' returns False. Without rename it returns True. It returns False when no family matches.
    ''' </summary>
    Private Function hasRecursiveFamily(localdoc As Document, Optional rename As Boolean = True) As Boolean
        Dim recfilter As New ElementClassFilter(GetType(Family))
        Dim fecc As FilteredElementCollector = New FilteredElementCollector(localdoc)
        Dim c2 As ICollection(Of Element) = fecc.WherePasses(recfilter).ToElements
        Dim famName = getFileNameOrPath(localdoc.PathName)
        For Each fam As Family In c2
            If fam.Name = famName And Not String.IsNullOrWhiteSpace(fam.Name) Then
                If rename Then
                    Dim trans As New Transaction(localdoc, "Rename Nested")
                    ' Start and Commit failures are swallowed, so the rename still runs after a
                    ' failed Start.
                    Try
                        trans.Start()
                    Catch ex As Exception

                    End Try
                    errlogString = errlogString & errFiller & "WARNING: RECURSIVE FAMILY: Renamed " & fam.Name & " to " & fam.Name + "-nested" & vbCrLf
                    fam.Name = fam.Name & "_nested"
                    Try
                        trans.Commit()
                    Catch ex As Exception

                    End Try
                    Return False
                Else
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' If the purge is skipped, it exits before the final typeless-family pass, so only the first
    ''' pass has run.
    ''' </summary>
    Private Function deleteUnusedFamilies(ByRef localdoc As Document) As Boolean
        deleteFamilieswithnoTypes(localdoc)
        If localdoc.IsFamilyDocument Then
            For Each prm As FamilyParameter In (localdoc.FamilyManager.Parameters)
                ' Any family parameter whose data type is a built-in category skips the whole type
                ' purge.
                If Category.IsBuiltInCategory(prm.Definition.GetDataType) Then
                    errlogString = errlogString & errFiller & "WARNING: Unused Family Purging not done" & vbCrLf
                    Exit Function
                End If
            Next

        End If

        Dim FEC As ElementClassFilter = New ElementClassFilter(GetType(FamilySymbol))
        Dim svColl As ICollection(Of ElementId) = New FilteredElementCollector(localdoc).WherePasses(FEC).ToElementIds

        Dim famInsColl As ICollection(Of ElementId) = New FilteredElementCollector(localdoc).WherePasses(New ElementClassFilter(GetType(FamilyInstance))).ToElementIds

        ' Removes every type that at least one placed instance uses. What remains in svColl is the
        ' set of unplaced types.
        For Each feibeid As ElementId In famInsColl
            Dim fei As FamilyInstance = localdoc.GetElement(feibeid)
            If svColl.Contains(fei.Symbol.Id) Then svColl.Remove(fei.Symbol.Id)
        Next


        ' The loop runs over a copy because svColl is changed inside it.
        Dim hsSvColl As New List(Of ElementId)
        For Each svId In svColl
            hsSvColl.Add(svId)
        Next
        For Each svid In hsSvColl
            Dim sv As FamilySymbol = localdoc.GetElement(svid)
            If Not sv Is Nothing Then
                ' Unplaced types in a tag category or in a family whose category name contains
                ' "profile" are kept. For example, a type in a "Profiles" family is removed from
                ' svColl and never deleted.
                If Not sv.Category.IsTagCategory AndAlso Not sv.Family.FamilyCategory.Name.ToLower.Contains("profile") Then
                    errlogString = errlogString & errFiller & "Purging family{" & sv.Family.Name & "{" & sv.Name & vbCrLf
                Else
                    If svColl.Contains(sv.Id) Then
                        svColl.Remove(sv.Id)
                    End If
                End If
            End If
        Next

        Dim trans As New Transaction(localdoc, "Purging families")
        Dim doTrans As Boolean = False
        Try
            ' A transaction is opened only when the document is not already modifiable, and it is
            ' committed only if this method opened it.
            If Not localdoc.IsModifiable Then
                trans.Start()
                doTrans = True
            End If
        Catch ex As Exception

        End Try
        For Each svid As ElementId In svColl
            Try
                localdoc.Delete(svid)
            Catch ex As Exception
                errlogString = errlogString & errFiller & "Purging family FAILED{" & svid.IntegerValue.ToString & "{" & svid.myGetElement().Name & vbCrLf

            End Try

        Next
        localdoc.Regenerate()
        Try
            If doTrans Then
                trans.Commit()
            End If
        Catch ex As Exception

        End Try
        ' Deleting types can leave families with no types, and this second pass removes them.
        deleteFamilieswithnoTypes(localdoc)
    End Function
    ''' <summary>
    ''' Deletes every family that has no types, except one with a blank name, one named exactly
    ''' "_nested", or the owner family. A family named "Chair_nested" with no types is still
    ''' deleted.
    ''' </summary>
    Private Function deleteFamilieswithnoTypes(ByRef localdoc As Document) As Boolean
        Dim famFEC As ElementClassFilter = New ElementClassFilter(GetType(Family))
        Dim famcounts As ICollection(Of ElementId) = New FilteredElementCollector(localdoc).WherePasses(famFEC).ToElementIds
        Dim curFamCounts As New List(Of ElementId)

        For Each famId As ElementId In famcounts
            Dim fam As Family = TryCast(localdoc.GetElement(famId), Family)
            If fam IsNot Nothing Then
                If fam.GetFamilySymbolIds.Count = 0 Then
                    curFamCounts.Add(famId)
                End If
            End If
        Next
        ' The name is read before transStop so the same transaction can be restarted at the end.
        ' It falls back to "ZentaDex" when there is none or the name is blank.
        Dim currentTrans As String = "ZentaDex"
        If MYactiveTrans.trans IsNot Nothing Then
            currentTrans = MYactiveTrans.trans.GetName
        End If
        If String.IsNullOrWhiteSpace(currentTrans) Then
            currentTrans = "ZentaDex"
        End If
        ' Families are deleted outside the caller's transaction. transStart at the end is always
        ' called, using the name saved above.
        transStop()
        Using tg As New Transaction(localdoc, "Purging families")
            Dim doTrans As Boolean = False
            If Not localdoc.IsModifiable Then
                tg.Start()
                doTrans = True
            End If
            For Each famId As ElementId In curFamCounts
                Dim curFam = localdoc.GetElement(famId)
                If curFam IsNot Nothing Then
                    Dim curName = curFam.Name
                    If Not String.IsNullOrWhiteSpace(curFam.Name) AndAlso Not curFam.Name.Equals("_nested") Then
                        Dim fam As Family = TryCast(curFam, Family)
                        If fam Is Nothing OrElse Not fam.IsOwnerFamily Then
                            Try
                                ' A failed delete is swallowed, and that family gets no log entry.
                                localdoc.Delete(famId.myIDtoIDList)
                                errlogString = errlogString & errFiller & "Purging family with no types{" & curName & vbCrLf
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                End If
            Next
            ' Regenerates before the commit so the document reflects the deletions. A commit
            ' failure is logged with the document path, not thrown.
            localdoc.Regenerate()
            If doTrans Then

                Try
                    tg.Commit()
                Catch ex As Exception
                    errlogString = errlogString & errFiller & "ERROR: Commit Failure in Delete Families with no Types{" & localdoc.PathName & vbCrLf
                End Try
            End If
        End Using
        transStart(currentTrans)
    End Function



End Class
