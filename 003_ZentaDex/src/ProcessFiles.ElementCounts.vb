' Counts and describes the contents of Revit family documents, recursing into nested families, and
' checks what the dimensions in a family refer to. countNestedElements and nestedElementInfo build
' a SortedList for one document. They then open each editable nested family with EditFamily, run
' the same routine on the child document, merge the child's list into the parent's list, and close
' the child without saving. The per-document lists come from countElementsUsingCategory (category
' key to count), countElementsUsingMaterials (material name to count) or listCategoryInformation
' (category path to a pipe-delimited description). chkDims builds one text line per dimension and
' writes the whole report to scanOutputFile in a single call.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.UI.Selection

Partial Public Class ProcessFiles
    Implements IExternalCommand

#Region "Count Elements"

    ''' <summary>
    ''' The return variable is the running accumulator. It starts with this document's own counts,
    ''' and each nested family's result is merged into it. Because the call recurses, families
    ''' nested at any depth are added in. The flag cbDet2 is passed as the addCounts argument of
    ''' combineSortedLists, so when it is off, a key that the parent already has keeps the parent's
    ''' value.
    ''' </summary>
    Private Function countNestedElements(ByVal localDoc As Document, Optional ByVal materials As Boolean = False) As SortedList 'count elements in nested families
        Dim filterClassFamily As ElementClassFilter
        Dim elementsFamilies As ICollection(Of Element)

        deleteUnusedFamilies(localDoc)

        If materials = False Then
            countNestedElements = countElementsUsingCategory(localDoc)
        Else
            countNestedElements = countElementsUsingMaterials(localDoc)
        End If


        ' The family walk only runs when nestedFamilyCount reports nested families, and
        ' hasRecursiveFamily is called with True before the families are collected.
        If nestedFamilyCount(localDoc) > 0 Then

            hasRecursiveFamily(localDoc, True)


            filterClassFamily = New ElementClassFilter(GetType(Family))
            elementsFamilies = New FilteredElementCollector(localDoc).WherePasses(filterClassFamily).ToElements

            For Each famE As Autodesk.Revit.DB.Family In elementsFamilies
                Dim famDoc As Document

                If famE.IsEditable = True Then
                    If famE.Name <> "" Then


                        Try
                            ' This checks the types of the parent document, not of famE. If the
                            ' parent has no types, or reading them throws, only the family name is
                            ' logged.
                            If localDoc.FamilyManager.Types.Size > 0 Then
                                writelog(localDoc.FamilyManager.CurrentType.Name & ":" & famE.Name)
                            Else
                                writelog(famE.Name)
                            End If
                        Catch ex As Exception
                            writelog(famE.Name)
                        End Try



                        ' Revit refuses EditFamily while the document is modifiable, so any open
                        ' transaction is ended first through transStop.
                        If localDoc.IsModifiable = True Then transStop()

                        ' If the family cannot be opened, the document path and family name are
                        ' logged and only this family is skipped; the loop carries on.
                        Try
                            famDoc = localDoc.EditFamily(famE)
                        Catch ex As Exception
                            writelog("Failed to edit family in: " & localDoc.PathName & "," & famE.Name)
                            Continue For
                        End Try


                        If materials = False Then
                            ' The trailing comma leaves materials at its default of False, so the
                            ' child is counted by category, the same way as its parent.
                            countNestedElements = combineSortedLists(countNestedElements, countNestedElements(famDoc,), cbDet2)
                        Else
                            countNestedElements = combineSortedLists(countNestedElements, countNestedElements(famDoc, True), cbDet2)
                        End If

                        ' Close(False) discards any changes made to the child document during the
                        ' recursive call, including anything done by deleteUnusedFamilies on it.
                        If famDoc IsNot Nothing Then
                            famDoc.Close(False)
                        End If


                    End If
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Returns True as soon as the document holds any GenericForm (solid or void forms) or any
    ''' ImportInstance. The GenericForm query runs first, and the import query only runs when no
    ''' form was found.
    ''' </summary>
    Private Function has3Delements(ByVal localdoc As Document) As Boolean
        Dim elementsGF As ICollection(Of Element)
        Dim elementsIm As ICollection(Of Element)

        elementsGF = New FilteredElementCollector(localdoc).OfClass(GetType(GenericForm)).ToElements


        If elementsGF.Count > 0 Then
            has3Delements = True
            Exit Function
        End If

        elementsIm = New FilteredElementCollector(localdoc).OfClass(GetType(ImportInstance)).ToElements

        If elementsIm.Count > 0 Then
            has3Delements = True
            Exit Function
        End If

        has3Delements = False
    End Function
    ''' <summary>
    ''' Follows the same traversal as countNestedElements but merges category descriptions with
    ''' valueAdd False, so the first description stored for a category path wins. Children whose
    ''' name is empty or whose category is "Section Marks" are opened and closed but not merged.
    ''' EditFamily sits outside any Try here, so a failure to open a family ends the whole call.
    ''' </summary>
    Private Function nestedElementInfo(ByVal localDoc As Document) As SortedList 'count elements in nested families
        Dim filterClassFamily As ElementClassFilter
        Dim elementsFamilies As ICollection(Of Element)

        deleteUnusedFamilies(localDoc)
        nestedElementInfo = listCategoryInformation(localDoc)
        If nestedFamilyCount(localDoc) > 0 Then

            hasRecursiveFamily(localDoc, True)

            filterClassFamily = New ElementClassFilter(GetType(Family))
            elementsFamilies = New FilteredElementCollector(localDoc).WherePasses(filterClassFamily).ToElements

            For Each famE As Autodesk.Revit.DB.Family In elementsFamilies
                Dim famDoc As Document



                If famE.IsEditable = True Then

                    If localDoc.IsModifiable = True Then transStop()

                    famDoc = localDoc.EditFamily(famE)

                    ' The Finally block closes the child document even when
                    ' listCategoryInformation or the merge throws.
                    Try
                    If famE.Name <> "" And famE.FamilyCategory.Name <> "Section Marks" Then
                        nestedElementInfo = combineSortedListsOfCats(nestedElementInfo, listCategoryInformation(famDoc), False)
                    End If
                    Finally
                    If famDoc IsNot Nothing Then
                        famDoc.Close(False)
                    End If
                    End Try
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Merges sl2 into sl1 in place and returns that same sl1 instance. Keys that exist only in sl2
    ''' are copied with their value. For keys in both lists, sl1's string is kept unless valueAdd is
    ''' True, in which case field 11 of the two "|"-delimited strings is summed through addValues.
    ''' </summary>
    Private Function combineSortedListsOfCats(ByVal sl1 As SortedList, ByVal sl2 As SortedList, Optional ByVal valueAdd As Boolean = False) As SortedList 'combine two sorted lists
        Dim tempKey As String
        Dim tempIndex As Integer
        Dim tempStr1 As String
        Dim tempStr2 As String
        Dim tempStr3 As String
        Dim i As Integer

        For i = 0 To sl2.Count - 1
            tempKey = sl2.GetKey(i)
            If sl1.Contains(tempKey) Then
                If valueAdd = True Then
                    tempIndex = sl1.IndexOfKey(tempKey)
                    tempStr1 = sl1.GetByIndex(tempIndex)
                    tempStr2 = sl2.GetByIndex(i)
                    tempStr3 = addValues(tempStr1, tempStr2, 11, "|")
                    sl1.SetByIndex(tempIndex, tempStr3)
                End If
            Else
                sl1.Add(tempKey, sl2.GetByIndex(i))
            End If
        Next
        combineSortedListsOfCats = sl1
    End Function
    ''' <summary>
    ''' Both strings must have at least itemToAdd + 1 fields, with integer text at that position, or
    ''' the indexing or CInt throws. For example, addValues("a,2,5", "b,3,7", 2) sums 5 and 7, so
    ''' field 2 of the first array becomes "12", and that array is joined again by arrayToString
    ''' using splitChar.
    ''' </summary>
    Private Function addValues(ByVal str1 As String, ByVal str2 As String, ByVal itemToAdd As Integer, Optional ByVal splitChar As String = ",") As String
        Dim tempstrArray1 As String()
        Dim tempstrArray2 As String()

        tempstrArray1 = str1.Split(splitChar)
        tempstrArray2 = str2.Split(splitChar)
        tempstrArray1(itemToAdd) = (CInt(tempstrArray1(itemToAdd)) + CInt(tempstrArray2(itemToAdd))).ToString

        addValues = arrayToString(tempstrArray1, splitChar)

    End Function
    ''' <summary>
    ''' Mutates and returns sl1. For example, sl1 {"A:B"→3} merged with sl2 {"A:B"→"2", "A:C"→4} and
    ''' addCounts True gives {"A:B"→"5", "A:C"→4}. With addCounts False, "A:B" stays 3. A shared key
    ''' is only summed when sl1's value passes IsNumeric; otherwise it is left unchanged.
    ''' </summary>
    Public Shared Function combineSortedLists(ByVal sl1 As SortedList, ByVal sl2 As SortedList, Optional ByVal addCounts As Boolean = False) As SortedList 'combine two sorted lists
        Dim tempKey As String
        Dim tempIndex As Integer
        Dim tempValue1 As Integer
        Dim tempValue2 As Integer
        Dim i As Integer

        For i = 0 To sl2.Count - 1
            tempKey = sl2.GetKey(i)
            If sl1.Contains(tempKey) Then
                If addCounts = True Then
                    tempIndex = sl1.IndexOfKey(tempKey)
                    If IsNumeric(sl1.GetByIndex(tempIndex)) Then
                        tempValue1 = sl1.GetByIndex(tempIndex)
                        tempValue2 = sl2.GetByIndex(i)
                        sl1.SetByIndex(tempIndex, (tempValue1 + tempValue2).ToString)
                    End If
                End If
            Else
                sl1.Add(tempKey, sl2.GetByIndex(i))
            End If
        Next
        combineSortedLists = sl1
    End Function
    ''' <summary>
    ''' Counts solid forms per material name. Void forms are skipped, and so are forms whose
    ''' "Material" parameter does not resolve to a Material element. Materials assigned to
    ''' subcategories are then added by MatOnCategories.
    ''' </summary>
    Public Function countElementsUsingMaterials(Optional ByVal localDoc As Document = Nothing) As SortedList 'counts elements using their category
        ' gets all elements in the current document
        Dim i As Integer
        Dim thisElement As Element
        Dim collector As FilteredElementCollector

        Dim anzrsMat As SortedList
        Dim otherMat As SortedList

        Dim elements As ICollection(Of Element)

        If localDoc Is Nothing Then
            localDoc = MYactiveDoc.doc
        End If

        anzrsMat = New SortedList
        otherMat = New SortedList
        ' Each pass makes a fresh collector because filters added to one FilteredElementCollector
        ' accumulate. Reusing a single collector would intersect the class filters and return
        ' nothing after the first pass.
        For i = 1 To 5
            collector = New FilteredElementCollector(localDoc)
            If i = 1 Then
                elements = collector.OfClass(GetType(Revolution)).ToElements
            ElseIf i = 2 Then
                elements = collector.OfClass(GetType(Extrusion)).ToElements
            ElseIf i = 3 Then
                elements = collector.OfClass(GetType(Blend)).ToElements
            ElseIf i = 4 Then
                elements = collector.OfClass(GetType(Sweep)).ToElements
            ElseIf i = 5 Then
                elements = collector.OfClass(GetType(SweptBlend)).ToElements
            End If

            If elements.Count > 0 Then


                For Each thisElement In elements
                    Dim mat As Autodesk.Revit.DB.Material
                    ' All five collected classes derive from GenericForm, so the cast yields an
                    ' object here and IsSolid separates solids from voids.
                    If TryCast(thisElement, GenericForm).IsSolid = True Then
                        Dim param As Parameter
                        param = thisElement.ParametersMap.Item("Material")

                        mat = localDoc.GetElement(param.AsElementId)

                        If Not mat Is Nothing Then
                            If Not anzrsMat.ContainsKey(mat.Name) Then
                                ' Counts are stored as strings such as "1". They are converted
                                ' implicitly to Integer when incremented and written back as
                                ' strings, so "4" becomes "5".
                                anzrsMat.Add(mat.Name, "1")
                            Else
                                Dim tempIndex As Integer
                                Dim tempValue1 As Integer
                                tempIndex = anzrsMat.IndexOfKey(mat.Name)
                                tempValue1 = anzrsMat.GetByIndex(tempIndex)
                                anzrsMat.SetByIndex(tempIndex, (tempValue1 + 1).ToString)
                            End If
                        End If

                    End If
                Next
            End If

        Next

        anzrsMat = MatOnCategories(anzrsMat, localDoc)

        countElementsUsingMaterials = anzrsMat
    End Function
    ''' <summary>
    ''' Adds each material assigned to a subcategory of the owner family's category, with a count of
    ''' "1", but only when that name is not already present, so existing form counts are never
    ''' changed. It needs a family document, because OwnerFamily is read, and falls back to
    ''' mdoc.Document when no document is given.
    ''' </summary>
    Private Function MatOnCategories(ByRef lmats As SortedList, Optional ByVal localDoc As Document = Nothing) As SortedList
        Dim tmpStr As String

        If localDoc Is Nothing Then
            localDoc = mdoc.Document
        End If

        For Each cat As Category In localDoc.OwnerFamily.FamilyCategory.SubCategories
            If Not cat.Material Is Nothing Then
                tmpStr = cat.Material.Name
                If Not lmats.ContainsKey(tmpStr) Then
                    lmats.Add(tmpStr, "1")
                End If
            End If
        Next

        Return lmats
    End Function
    ''' <summary>
    ''' For each category returned by newGetAllFamilyCats, counts every element in that category;
    ''' element types are not excluded here. The key is "parent:category", or
    ''' "familyCategory:category" for a category with no parent; for example, a subcategory "Hidden"
    ''' of "Generic Models" gives "Generic Models:Hidden". A first count is stored as an Integer,
    ''' while a summed duplicate is stored as a string.
    ''' </summary>
    Private Function countElementsUsingCategory(ByVal Optional localDoc As Document = Nothing) As SortedList 'counts elements using their category


        If localDoc Is Nothing Then
            localDoc = MYactiveDoc.doc
        End If

        Dim famCats As CategorySet = newGetAllFamilyCats(localDoc)

        Dim famCat As Category = localDoc.OwnerFamily.FamilyCategory
        Dim anzCats As New SortedList

        For Each cat As Category In famCats

            Dim bicCatFilt As New ElementCategoryFilter(cat.Id)
            Dim cntr As Integer = New FilteredElementCollector(localDoc).WherePasses(bicCatFilt).Count

            Dim categoryname As String = cat.Name

            Dim key As String

            If Not cat.Parent Is Nothing Then
                key = cat.Parent.Name & ":" & categoryname
            Else
                key = localDoc.OwnerFamily.FamilyCategory.Name & ":" & categoryname
            End If

            If anzCats.Contains(key) Then
                Dim tempIndex As Integer
                Dim tempValue1 As Integer
                tempIndex = anzCats.IndexOfKey(key)
                tempValue1 = CInt(anzCats.GetByIndex(tempIndex)) + cntr
                anzCats.SetByIndex(tempIndex, tempValue1.ToString)
            Else
                anzCats.Add(key, cntr)
            End If
        Next
        countElementsUsingCategory = anzCats
    End Function
    ''' <summary>
    ''' Builds one pipe-delimited description per category path, from the categories returned by
    ''' newGetAllFamilyCats minus "Levels". Each description carries the line colour, line weights,
    ''' line pattern, material and item count. Only the first category named "Levels" is erased, and
    ''' the loop stops right after, so the set is not enumerated again once it has changed.
    ''' </summary>
    Private Function listCategoryInformation(Optional ByVal localDoc As Document = Nothing) As SortedList 'counts elements using their category
        Dim allCats As CategorySet
        Dim famCat As Category
        Dim categoryname As String
        Dim catInfo As SortedList

        Dim allCatInfo As SortedList

        If localDoc Is Nothing Then
            localDoc = MYactiveDoc.doc
        End If

        allCats = newGetAllFamilyCats(localDoc)

        For Each cat As Category In allCats
            If cat.Name.Equals("Levels") Then
                allCats.Erase(cat)
                Exit For
            End If
        Next

        famCat = localDoc.OwnerFamily.FamilyCategory
        ' countLines maps line-style names to curve counts. Line styles are subcategories of
        ' Lines, so a category whose name matches a style has its curve count added to its element
        ' count.
        catInfo = countLines(localDoc)

        allCatInfo = New SortedList

        For Each cat As Category In allCats

            categoryname = famCat.Name

            If Not cat Is Nothing Then
                Dim bicCatFilt As New ElementCategoryFilter(cat.Id)
                ' Only instances are counted here; element types are excluded, unlike in
                ' countElementsUsingCategory.
                Dim anzThisCat As Integer = New FilteredElementCollector(localDoc).WherePasses(bicCatFilt).WhereElementIsNotElementType.Count

                If catInfo.ContainsKey(cat.Name) Then
                    anzThisCat = anzThisCat + catInfo(cat.Name)
                End If
                Dim subInofo As String = ""

                ' User-created subcategories have non-negative ids, while built-in categories have
                ' negative ids.
                If cat.Id.IntegerValue >= 0 Then
                    subInofo = "Subcategory"
                Else
                    subInofo = "Subcategory:BuiltIn"
                End If

                ' The path has up to three levels. A top-level category repeats its own name, for
                ' example "Generic Models:Generic Models". The value set from famCat just above is
                ' always replaced in this branch.
                If Not cat.Parent Is Nothing Then
                    If Not cat.Parent.Parent Is Nothing Then
                        categoryname = cat.Parent.Parent.Name & ":" & cat.Parent.Name & ":" & cat.Name
                    Else
                        categoryname = cat.Parent.Name & ":" & cat.Name
                    End If
                Else
                    categoryname = cat.Name & ":" & cat.Name
                End If

                ' When a path appears twice, only the first description is kept.
                If Not allCatInfo.Contains(categoryname) Then

                    ' A sample result is "Subcategory|Generic Models:Edge|RGB| 0|0|0|Weight
                    ' Projection|1|Weight Cut|1|LinePattern|...|Material|None|Item Count|3". Note
                    ' the space after "RGB|".
                    Dim catInfoStr As String = subInofo & "|" & categoryname & "|"
                    catInfoStr = catInfoStr & "RGB| " & cat.LineColor.Red.ToString
                    catInfoStr = catInfoStr & "|" & cat.LineColor.Green.ToString
                    catInfoStr = catInfoStr & "|" & cat.LineColor.Blue.ToString

                    catInfoStr = catInfoStr & "|Weight Projection|" & cat.GetLineWeight(GraphicsStyleType.Projection).ToString
                    catInfoStr = catInfoStr & "|Weight Cut|" & cat.GetLineWeight(GraphicsStyleType.Cut).ToString

                    Dim tempLinePatternId As Autodesk.Revit.DB.ElementId

                    tempLinePatternId = cat.GetLinePatternId(GraphicsStyleType.Projection)

                    If Not tempLinePatternId = Autodesk.Revit.DB.ElementId.InvalidElementId Then
                        Dim tempLinePattern As Autodesk.Revit.DB.Element = myGetElement(tempLinePatternId, localDoc)
                        If Not tempLinePattern Is Nothing Then
                            catInfoStr = catInfoStr & "|LinePattern|" & wrap(tempLinePattern.Name)
                        Else
                            catInfoStr = catInfoStr & "|LinePattern|" & "None"
                        End If
                    Else
                        catInfoStr = catInfoStr & "|LinePattern|" & "None"
                    End If

                    If Not cat.Material Is Nothing Then
                        catInfoStr = catInfoStr & "|Material|" & wrap(cat.Material.Name)
                    Else
                        catInfoStr = catInfoStr & "|Material|" & "None"
                    End If

                    catInfoStr = catInfoStr & "|Item Count|" & CStr(anzThisCat)
                    Dim inAnzRSCategory As Boolean = False
                    ' Only user subcategories (id > 0) are checked. The pair of family category
                    ' name and subcategory name must match columns 0 and 1 of some row of
                    ' anzrsCat, or a WARNING field is appended.
                    If cat.Id.IntegerValue > 0 Then
                        For i = 0 To anzrsCat.GetUpperBound(0)
                            If anzrsCat(i, 0) = famCat.Name And anzrsCat(i, 1) = cat.Name Then
                                inAnzRSCategory = True
                                Exit For
                            End If
                        Next

                        If inAnzRSCategory = False Then
                            catInfoStr = catInfoStr & "|WARNING: Non ANZRS category " & cat.Name
                        End If
                    End If

                    allCatInfo.Add(categoryname, catInfoStr)
                End If
            End If
        Next
        Return allCatInfo
    End Function
    ''' <summary>
    ''' Returns True when any GenericForm is hidden in at least one of the coarse, medium or fine
    ''' detail levels. If any form throws while its visibility is read, the rest are not checked and
    ''' the result is False.
    ''' </summary>
    Private Shared Function chkDetailLevels(Optional ByVal localDoc As Document = Nothing) As Boolean
        Dim thisElement As GenericForm
        Dim enumark As FamilyElementVisibility

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        Dim elements As ICollection(Of Element) = New FilteredElementCollector(localDoc).OfClass(GetType(GenericForm)).ToElements
        If elements.Count > 0 Then
            Try
                For Each thisElement In elements

                    enumark = thisElement.GetVisibility

                    If enumark.IsShownInCoarse = True And _
                    enumark.IsShownInFine = True And _
                    enumark.IsShownInMedium = True Then
                    Else
                        Return True
                    End If

                Next
            Catch ex As Exception
            End Try
        End If
        Return False
    End Function
    ''' <summary>
    ''' Only curves whose runtime type name is SymbolicCurve are examined. Any such curve that is
    ''' view-specific, or hidden in at least one detail level, returns True. An element that throws
    ''' is skipped, and the loop goes on to the next one.
    ''' </summary>
    Private Shared Function chkDetailLevelsView(Optional ByVal localDoc As Document = Nothing) As Boolean
        Dim thisElement As CurveElement
        Dim enumark As FamilyElementVisibility

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        Dim elements As ICollection(Of Element) = New FilteredElementCollector(localDoc).OfClass(GetType(CurveElement)).ToElements
        If elements.Count > 0 Then
            For Each thisElement In elements
                Try
                    If thisElement.GetType.Name.Equals("SymbolicCurve") Then
                        enumark = TryCast(thisElement, SymbolicCurve).GetVisibility
                        If enumark.VisibilityType.Equals(FamilyElementVisibilityType.ViewSpecific) Then
                            Return True
                        End If
                        If enumark.IsShownInCoarse = True And _
                        enumark.IsShownInFine = True And _
                        enumark.IsShownInMedium = True Then
                        Else
                            Return True
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Maps line-style names to the number of curve instances drawn with each style. Values here
    ''' are Integers, unlike the string counts used elsewhere in this class.
    ''' </summary>
    Public Function countLines(ByVal localdoc As Document) As SortedList
        Dim elements As ICollection(Of Element) = New FilteredElementCollector(localdoc).OfClass(GetType(CurveElement)).WhereElementIsNotElementType.ToElements

        Dim anzrsLines As SortedList = New SortedList

        For Each ce As CurveElement In elements
            If Not ce.LineStyle.Name Is Nothing Then
                If anzrsLines.Contains(ce.LineStyle.Name) Then
                    Dim tempIndex As Integer
                    Dim tempValue1 As Integer
                    tempIndex = anzrsLines.IndexOfKey(ce.LineStyle.Name)
                    tempValue1 = anzrsLines.GetByIndex(tempIndex)
                    tempValue1 = tempValue1 + 1
                    anzrsLines.SetByIndex(tempIndex, tempValue1)
                Else
                    anzrsLines.Add(ce.LineStyle.Name, 1)
                End If
            End If
        Next

        Return anzrsLines

    End Function
#End Region

#Region "Dimaneion checks"

    ''' <summary>
    ''' Builds one line per dimension, prefixed with the quoted document path and the family
    ''' category. A labelled dimension has its references checked strictly, so any target other than
    ''' a Level or ReferencePlane produces a WARNING. Unless reportAll is set, only lines containing
    ''' WARNING are kept, and they are written with a single writelog call after the loop.
    ''' </summary>
    Public Function chkDims(ByVal localDoc As Document, Optional ByVal reportAll As Boolean = False) As Boolean
        Dim elements As ICollection(Of Element)
        Dim pre As String
        Dim thisElement As Dimension
        Dim strresult As String
        Dim strOutput As String
        Dim famName As String

        pre = """" & localDoc.PathName.ToString & """," & localDoc.OwnerFamily.FamilyCategory.Name.ToString & ","

        elements = New FilteredElementCollector(localDoc).OfClass(GetType(Dimension)).WhereElementIsNotElementType.ToElements

        thisElement = Nothing
        strresult = ""
        strOutput = ""
        For Each thisElement In elements
            Dim thisref As Reference
            Dim anzRefs As Integer
            Dim it As ReferenceArrayIterator

            Try
                ' An unlabelled dimension has no FamilyLabel, so this line throws and control
                ' passes to the Catch path. That path reports the dimension's value instead and
                ' checks its references non-critically.
                famName = thisElement.FamilyLabel.Definition.Name
                Dim refA As ReferenceArray = thisElement.References

                it = refA.ForwardIterator

                strresult = "Dim Label: " & famName & ",Dim ID: " & thisElement.Id.ToString & ",References " & refA.Size.ToString

                anzRefs = 1
                Do While (it.MoveNext)

                    thisref = DirectCast(it.Current, Reference)

                    strresult = strresult & "," & chkValidRefType(localDoc.GetElement(thisref), True)
                    anzRefs = anzRefs + 1
                Loop
            Catch

                Dim refA As ReferenceArray = thisElement.References

                it = refA.ForwardIterator
                ' Equal-segment dimensions are reported as such before the type-name check, and
                ' only dimensions that are neither get their ValueString.
                If thisElement.AreSegmentsEqual Then
                    strresult = "Dim Value: Equal Segements,Dim ID: " & thisElement.Id.ToString & ",References " & refA.Size.ToString
                Else
                    If thisElement.Name = "Alignment" Then
                        strresult = "Dim Value: Alignment,Dim ID: " & thisElement.Id.ToString & ",References " & refA.Size.ToString
                    Else
                        strresult = "Dim Value: " & thisElement.ValueString & ",Dim ID: " & thisElement.Id.ToString & ",References " & refA.Size.ToString
                    End If
                End If


                anzRefs = 1
                Do While (it.MoveNext)
                    thisref = DirectCast(it.Current, Reference)

                    strresult = strresult & "," & chkValidRefType(localDoc.GetElement(thisref))
                    anzRefs = anzRefs + 1
                Loop
            End Try

            ' For example, a labelled dimension that references an Extrusion adds "WARNING:
            ' Dimension references Extrusion item. ID …", so its line is written even when
            ' reportAll is False.
            If reportAll = True Or InStr(strresult, "WARNING") > 0 Then

                strOutput = strOutput & pre & strresult & vbCrLf
            End If

        Next
        writelog(strOutput, scanOutputFile, False, False, True, False, False, False)

    End Function
    ''' <summary>
    ''' n is the 1-based position of the last "." in the full type name, found by InStrRev; for
    ''' Autodesk.Revit.DB.ReferencePlane it is 18. trimRold receives n + 1, and its result n1 is
    ''' matched against Level and ReferencePlane. When critical is False, every type is reported as
    ''' plain "Type:" text. Debug.Print only writes to the debug output.
    ''' </summary>
    Private Function chkValidRefType(ByVal e As Element, Optional ByVal critical As Boolean = False) As String

        Dim str As String
        Dim n As Integer

        str = e.GetType.ToString
        n = InStrRev(str, ".")
        Dim n1 As String = trimRold(str, n + 1)
        Debug.Print(n & "  " & n1)


        If n1 = "Level" Or n1 = "ReferencePlane" Then

            chkValidRefType = "Type: " & n1
        Else
            If critical = True Then
                chkValidRefType = "WARNING: Dimension references " & n1 & " item. ID " & e.Id.ToString
            Else
                chkValidRefType = "Type: " & n1
            End If
        End If
    End Function
#End Region


    ''' <summary>
    ''' Searches the header row (row 0) for the first column whose text contains find, ignoring
    ''' case, and returns -1 when none does. For example, with headers {"Family Name", "Category"},
    ''' a search for "name" returns 0.
    ''' </summary>
    Public Function findColumn(ByVal arr As String(,), ByVal find As String) As Integer
        For i = 0 To arr.GetUpperBound(1)
            If arr(0, i).ToLower.Contains(find.ToLower) Then
                findColumn = i
                Exit Function
            End If
        Next

        findColumn = -1
    End Function
End Class
