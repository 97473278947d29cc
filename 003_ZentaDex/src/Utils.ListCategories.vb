Option Explicit On
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Forms

Imports System.Windows.Media
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.IFC.IFCCategoryOverrides
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports ZentaDex.Utils


#Disable Warning IDE1006 ' Naming Styles
#Disable Warning BC42104 ' Variable 'varname' is used before it has been assigned a value. A null reference exception could result at runtime.
#Disable Warning BC42314, BC42104, BC42105, BC42106, BC42107

Partial Public Class Utils
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42107
    Shared Function isViewOpen(v As Autodesk.Revit.DB.View, Optional ByRef isActiveView As Boolean = False) As Boolean

        ' isActiveView is only ever set to True, never reset, so the caller must pass in
        ' False.
        If v.Document.ActiveView.Id.IntegerValue = v.Id.IntegerValue Then
            isActiveView = True
        End If
        ' The view counts as open only if one of the document's open UI views has its id.
        Dim uidoc As New UIDocument(v.Document)
        Dim ov As IList(Of UIView) = uidoc.GetOpenUIViews
        For Each uiv As UIView In ov
            If uiv.ViewId.IntegerValue = v.Id.IntegerValue Then
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Falls back to MYactiveDoc.doc when no document is passed.
    ''' </summary>
    Shared Function isWorksetOpen(wsid As WorksetId, Optional localdoc As Document = Nothing) As Boolean
        If localdoc Is Nothing Then
            localdoc = MYactiveDoc.doc
        End If
        ' A document without worksharing has no closed worksets, so every id counts as open.
        ' Any exception while reading the table shows a message box and returns False.
        If localdoc.IsWorkshared Then
            Try
                Dim wst As WorksetTable = localdoc.GetWorksetTable()
                Return wst.GetWorkset(wsid).IsOpen
            Catch ex As Exception
                MsgBox("Failed to determine worksharing editability.")
                Return False
            End Try
        End If
        Return True

    End Function
    ''' <summary>
    ''' joins two lists and returns the first
    ''' </summary>
    ''' <param name="rwc1">Primary list</param>
    ''' <param name="rwc2">List to be added</param>
    ''' <returns>The first list with all contents of the second appended</returns>
    ''' <remarks></remarks>
    Shared Function joinRefWithcontextArrays(rwc1 As List(Of ReferenceWithContext), rwc2 As List(Of ReferenceWithContext)) As List(Of ReferenceWithContext)

        ' rwc1 is changed in place and the same instance is returned; rwc2 stays as it is.
        ' Duplicates are not filtered.
        For Each rwc As ReferenceWithContext In rwc2
            rwc1.Add(rwc)
        Next

        Return rwc1

    End Function
    ''' <summary>
    ''' Lists all materials alphabetically returns a sortedlist of names
    ''' </summary>
    ''' <param name="localDoc">The document in which to look for materials.</param>
    ''' <returns>A sorted list of names and material elements</returns>
    ''' <remarks>Here because it's a utility called from anypart of Revit</remarks>
    Shared Function listAllMats(ByRef localDoc As Autodesk.Revit.DB.Document) As SortedList(Of String, Material)


        Dim allMats As List(Of Material) = getAllMats(localDoc)
        Dim sl As New SortedList(Of String, Material)

        If allMats Is Nothing Then Return sl
        For Each m As Material In allMats
            Try
                ' SortedList.Add throws on a repeated key, so the first material with a given
                ' name is kept and later namesakes are dropped.
                sl.Add(m.Name, m)
            Catch ex As Exception

            End Try

        Next

        Return sl

    End Function
    ''' <summary>
    ''' Lists all materials alphabetically in a sorted list
    ''' </summary>
    ''' <param name="localDoc">The document in which to look for materials.</param>
    ''' <returns>A Sorted List of names</returns>
    ''' <remarks>Here because it's a utility called from anypart of Revit</remarks>
    Shared Function listAllMatsSorted(ByRef localDoc As Autodesk.Revit.DB.Document) As SortedList

        Dim allMats As List(Of Material) = getAllMats(localDoc)
        Dim sl As New SortedList

        If allMats Is Nothing Then Return sl
        For Each m As Material In allMats
            Try
                ' Only the keys matter; the value is a placeholder. Repeated names are dropped
                ' as in listAllMats.
                sl.Add(m.Name, "dummy")
            Catch ex As Exception

            End Try

        Next

        Return sl


    End Function
    ''' <summary>
    ''' a not very efficient list search, ignoring case
    ''' </summary>
    ''' <param name="lb">The listbox to be queried</param>
    ''' <param name="val">the string to be searched for</param>
    ''' <returns>true or false</returns>
    ''' <remarks></remarks>
    Shared Function listBoxContains(lb As ListBox, val As String) As Boolean

        val = val.ToLower

        For i As Integer = 0 To lb.Items.Count - 1
            ' Items are read late-bound, so each item must be a String; any other item type
            ' throws here. Both sides are lowercased before comparing.
            If lb.Items.Item(i).tolower = val Then

                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Takes a string of strings separated by a common delimiter and dumps it into a list box
    ''' </summary>
    ''' <param name="impList">A string array of values</param>
    ''' <param name="lView">The listbox in which to add the values</param>
    ''' <param name="NoClear">If true, values added by impList will be added to existing items</param>
    ''' <param name="sep1">A character string that will be used to split the array string. Defaults to carriage return</param>
    ''' <returns>False</returns>
    ''' <remarks></remarks>
    Shared Function listBoxStuffer(impList As String, ByRef lView As ListBox, Optional ByVal NoClear As Boolean = False, Optional ByVal sep1 As String = vbCrLf) As Boolean
        ' A Nothing input returns before clearing, so lView keeps its old items.
        If impList Is Nothing Then Return False
        ' StringSplitOptions.None keeps empty pieces, so "a" & vbCrLf & "b" & vbCrLf adds
        ' three items, the last one empty. The function always returns False.
        Dim arl() As String = impList.Split({sep1}, StringSplitOptions.None)
        If NoClear = False Then
            lView.Items.Clear()
        End If
        If arl IsNot Nothing Then
            For Each a As String In arl
                lView.Items.Add(a)

            Next
        End If


    End Function
    Shared Function listBoxStuffer(impList As String(), ByRef ListBox As ListBox, Optional ByVal NoClear As Boolean = False, Optional ByVal sep1 As String = vbCrLf, Optional ByVal sep2 As String = ",", Optional fit As Boolean = False) As Boolean
        If impList Is Nothing Then Return False
        Dim arl() As String = impList

        If NoClear = False Then
            ListBox.Items.Clear()
        End If
        If arl IsNot Nothing Then
            For Each a As String In arl
                ' A failed Add is skipped so the remaining strings still go in. A Nothing
                ' array leaves ListBox untouched.
                Try
                    ListBox.Items.Add(a)
                Catch ex As Exception

                End Try


            Next
        End If


    End Function


    ''' <summary>
    ''' Shuffles list items from one list to another. Also handles 'anded' and 'ored' strings to create new values.
    ''' </summary>
    ''' <param name="lbFrom">The (first) selected listbox</param>
    ''' <param name="lbTo">The (other) selected listbox</param>
    ''' <param name="All">If this is true take all items in lbFrom, otherwise only the selected items</param>
    ''' <param name="keepSelected">If true, keep the items selected in lbFrom, otherwise remove them</param>
    ''' <param name="join">If true, create a new string in lbListBox ord-ing each selected items in the ListBoxFrom</param>
    ''' <param name="andChar">Defaults to "&"</param>
    ''' <param name="orChar">Defaults to "|"</param>
    ''' <remarks>If join is false and lbFrom contains an "or'ed" or "and'ed" item, the string will be chopped up and the pieces added embedded in the lbTo</remarks>
    Shared Function listBoxtolistBox(ByRef lbFrom As ListBox, ByRef lbTo As ListBox, Optional All As Boolean = False, Optional keepSelected As Boolean = False, Optional join As Boolean = False, Optional orChar As String = "|", Optional andChar As String = "&")
        Dim i As Integer

        ' The count is read before All selects everything, so join with All still needs two
        ' items already selected. On failure neither list is touched and Nothing is returned.
        If join And lbFrom.SelectedItems.Count < 2 Then
            MsgBox("You must have at least two items selected to join parameters")
            Return Nothing
        End If

        If All Then
            For i = 0 To lbFrom.Items.Count - 1
                lbFrom.SelectedItems.Add(lbFrom.Items(i))
            Next

        End If

        'look to see if there is an insertion point in ListBoxTo
        Dim insertAt As Integer = -1

        ' Only the first selected index in lbTo is used; -1 means append at the end.
        If lbTo.SelectedItems.Count > 0 Then insertAt = lbTo.SelectedIndices(0)

        If join = True Then
            'join all of the selected items into one string
            Dim tStr As String = ""
            For i = 0 To lbFrom.SelectedItems.Count - 1
                tStr += lbFrom.SelectedItems(i).ToString & orChar
            Next
            ' Example: selected "A" and "B" build "A|B|", and trimming the trailing orChar
            ' leaves "A|B". The duplicate check against lbTo ignores case.
            tStr = trimEnd(tStr, orChar)
            If Not listBoxContains(lbTo, tStr) Then
                If insertAt >= 0 Then
                    lbTo.Items.Insert(insertAt, tStr)
                Else
                    lbTo.Items.Add(tStr)
                End If
            End If
        Else
            'simple one by one transfer
            If insertAt >= 0 Then 'there is an insertion point from above

                ' Every piece is inserted at the same index, so each later insert lands before
                ' the earlier ones. Walking the selection backwards keeps lbFrom's order in
                ' lbTo. Pieces split from one item go in forwards and so end up reversed:
                ' "a&b" inserted at 2 reads b, then a.
                For i = lbFrom.SelectedItems.Count - 1 To 0 Step -1
                    Dim r As String = lbFrom.SelectedItems(i)
                    If r.Contains(andChar) Then
                        ' andChar is tested before orChar, so "A|B&C" splits only on "&", into
                        ' "A|B" and "C". Split receives a String where a Char is expected, so
                        ' only the first character of andChar or orChar is a split point.
                        Dim tl() As String = r.Split(andChar)
                        For j = 0 To tl.GetUpperBound(0)
                            If Not listBoxContains(lbTo, tl(j).Trim) Then
                                lbTo.Items.Insert(insertAt, tl(j).Trim)
                            End If
                        Next
                    ElseIf r.Contains(orChar) Then
                        Dim tl() As String = r.Split(orChar)
                        For j = 0 To tl.GetUpperBound(0)
                            If Not listBoxContains(lbTo, tl(j).Trim) Then
                                lbTo.Items.Insert(insertAt, tl(j).Trim)
                            End If
                        Next
                    Else
                        If Not listBoxContains(lbTo, r) Then
                            lbTo.Items.Insert(insertAt, r)
                        End If
                    End If


                Next

            Else

                For i = 0 To lbFrom.SelectedItems.Count - 1
                    Dim r As String = lbFrom.SelectedItems(i)
                    If r.Contains(andChar) Then
                        Dim tl() As String = r.Split(andChar)
                        For j = 0 To tl.GetUpperBound(0)
                            If Not listBoxContains(lbTo, tl(j).Trim) Then
                                lbTo.Items.Add(tl(j).Trim)
                            End If
                        Next
                    ElseIf r.Contains(orChar) Then
                        Dim tl() As String = r.Split(orChar)
                        For j = 0 To tl.GetUpperBound(0)
                            If Not listBoxContains(lbTo, tl(j).Trim) Then
                                lbTo.Items.Add(tl(j).Trim)
                            End If
                        Next
                    Else
                        If Not listBoxContains(lbTo, r) Then
                            lbTo.Items.Add(r)
                        End If
                    End If

                Next

            End If
        End If
        'now remove everything that was selected in lbFrom

        For i = lbFrom.SelectedIndices.Count - 1 To 0 Step -1
            ' Removing from the highest selected index down keeps the lower indices valid.
            ' With keepSelected the selected items stay in lbFrom, still selected.
            If keepSelected = False Then lbFrom.Items.RemoveAt(lbFrom.SelectedIndices(i))
        Next
        If keepSelected = False Then

            lbFrom.SelectedItems.Clear()

        End If


    End Function

    Shared Function ListCategoryNameMap(ByVal nMap As CategoryNameMap, ByRef doc As Autodesk.Revit.DB.Document)
        Dim res As String = ""
        Dim cat As Category

        ' Only family documents have an OwnerFamily; any other document gets a message and
        ' Nothing. Any later exception is swallowed and Nothing is returned.
        If doc.IsFamilyDocument = False Then
            MsgBox("This routine only works for family files")
            Return Nothing
        End If

        Try

            cat = doc.OwnerFamily.FamilyCategory
            res += """" & cat.Name & """" & "," & vbCrLf


            If nMap Is Nothing OrElse nMap.Size = 0 Then

                res += "No SubCategories" & vbCrLf
            Else

                For Each myc As Category In nMap

                    res += """" & myc.Name & """"

                    res += ",""" & myc.IsReadOnly() & """"

                    res += vbCrLf

                Next
            End If
            Return sortList(res, vbCrLf, False, ":")
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Returns all the categories/subcategories in the document
    ''' </summary>
    ''' <param name="nMap">Category Name map created by the calling function</param>
    ''' <param name="doc">Document in which the filter is happening</param>
    ''' <param name="preFix">Used for CSV creation of set file</param>
    ''' <param name="chkANZRS">If true, checks Built Ins to see if anything other than the NCS one is there. Will need updating</param>
    ''' <param name="simple">If true, don't bother with counting</param>
    ''' <returns>String listing categories and subcategories in the loop</returns>
    ''' <remarks></remarks>
    Shared Function ListCats(ByVal nMap As CategoryNameMap, ByRef doc As Autodesk.Revit.DB.Document, Optional ByVal preFix As String = "",
                             Optional ByVal chkANZRS As Boolean = True, Optional simple As Boolean = False)
        Dim res As String = ""
        Dim cat As Category
        Dim ct As SortedList
        Try

            ' InStr is 1-based and returns 0 when the text is absent, so tempPre is the text
            ' before "Subcategory", or empty. Example: "Fam,Subcategory," gives InStr 5 and
            ' tempPre "Fam,".
            Dim tempPre As String = Left(preFix, Math.Max(0, InStr(preFix, "Subcategory") - 1))
            cat = doc.OwnerFamily.FamilyCategory
            res += tempPre & """" & cat.Name & ""","

            If simple = False Then
                ct = countElementsUsingCategory() 'keyed on category name
                res += ",RGB, " & cat.LineColor.Red.ToString
                res += "," & cat.LineColor.Green.ToString
                res += "," & cat.LineColor.Blue.ToString

                res += ",Weight Projection," & cat.GetLineWeight(GraphicsStyleType.Projection).ToString
                res += ",Weight Cut," & cat.GetLineWeight(GraphicsStyleType.Cut).ToString

                If cat.Material IsNot Nothing Then
                    res += ",Material," & wrap(cat.Material.Name, False, False, ",")
                Else
                    res += ",Material,None"
                End If
                ' The non-generic SortedList returns Nothing for a missing key, so a family
                ' category absent from ct throws here. The catch logs it, and the text built
                ' so far is still returned.
                res += ",Item Count," & ct.Item(cat.Name).ToString

            End If

            res += vbCrLf

            Dim subCats As CategoryNameMap = doc.OwnerFamily.FamilyCategory.SubCategories

            ' subCats only decides whether anything is listed; the rows themselves come from
            ' getAllBuiltinCatsVis.
            If subCats Is Nothing OrElse subCats.Size = 0 Then

                res += preFix & "No SubCategories" & vbCrLf
            Else
                'Get all cats and subcats for lib and project
                Dim allbipct As CategorySet = getAllBuiltinCatsVis(True, Nothing, False)


                For Each myc As Category In allbipct
                    'Find the builtinsubcats visibility 
                    Dim myPrefix As String = preFix
                    ' Negative ids are built-in categories. Their prefix gains ":BuiltIn" only
                    ' when preFix contains "Subcategory".
                    If myc.Id.IntegerValue < 0 Then
                        myPrefix = preFix.Replace("Subcategory", "Subcategory:BuiltIn")
                    End If

                    res += myPrefix & """" & myc.Name & """"
                    If simple = False Then
                        res += ",RGB, " & myc.LineColor.Red.ToString
                        res += "," & myc.LineColor.Green.ToString
                        res += "," & myc.LineColor.Blue.ToString

                        res += ",Weight Projection," & myc.GetLineWeight(GraphicsStyleType.Projection).ToString
                        res += ",Weight Cut," & myc.GetLineWeight(GraphicsStyleType.Cut).ToString

                        If myc.Material IsNot Nothing Then
                            res += ",Material," & wrap(myc.Material.Name, False, False, ",")
                        Else
                            res += ",Material,None"
                        End If
                        If ct.ContainsKey(myc.Name) Then
                            res += ",Item Count," & ct.Item(myc.Name).ToString
                        Else
                            res += ",Item Count,0"
                        End If

                        'chkanzrs
                        Dim cFound As Boolean = False
                        ' Only non-built-in categories are checked. anzrsCat is read as rows
                        ' of parent category name and subcategory name, both compared
                        ' case-sensitively. A pair not found adds a warning to the row.
                        If chkANZRS And myc.Id.IntegerValue > 0 Then
                            For i = 0 To ProcessFiles.anzrsCat.GetUpperBound(0)

                                If ProcessFiles.anzrsCat(i, 0) = cat.Name And ProcessFiles.anzrsCat(i, 1) = myc.Name Then
                                    cFound = True
                                    Exit For

                                End If
                            Next
                            If cFound = False Then
                                res += ",WARNING: Non ANZRS category " & myc.Name
                            End If
                        End If

                    End If
                    res += vbCrLf
                Next

            End If

            Return sortList(res & vbCrLf, vbCrLf, False, ":")

        Catch ex As Exception
            ' On failure the partly built text is still sorted and returned.
            writelog(ex.Message & ex.StackTrace, "", False, False, False, False, False, False)
        End Try

        Return sortList(res & vbCrLf, vbCrLf, False, ":")
    End Function


    Shared Function listCatsAll(Optional mainCat As String = "", Optional ByVal ListSubCats As Boolean = False, Optional ByVal subCatsOnly As Boolean = False, Optional localdoc As Document = Nothing) As String
        If localdoc Is Nothing Then
            setToMyActiveDocIfNothing(localdoc)
        End If

        ' An unassigned String counts as empty in concatenation, so these need no initial
        ' value.
        Dim retStr As String
        Dim subcatStr As String
        For Each c As Category In localdoc.Settings.Categories

            ' An empty mainCat lists every category; otherwise names match ignoring case. Both
            ' sides of Or are always evaluated.
            If mainCat = "" Or mainCat.ToLower = c.Name.ToLower Then
                retStr += c.Name & vbCrLf
                If ListSubCats Then
                    For Each scat As Category In c.SubCategories
                        retStr += c.Name & "," & scat.Name & vbCrLf
                        subcatStr += scat.Name & vbCrLf
                    Next
                End If
            End If
        Next
        ' subcatStr is filled only when ListSubCats is True, so subCatsOnly alone gives
        ' nothing to sort. Names shared by subcategories of different parents appear more than
        ' once.
        If subCatsOnly Then
            Return (sortList(subcatStr, vbCrLf, False, ":"))


        Else

            Return (sortList(retStr, vbCrLf, False, ":"))


        End If
    End Function


    ''' <summary>
    ''' lists a compound structure. useful for debugging
    ''' </summary>
    ''' <param name="cs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function listCompoundStructure(cs As CompoundStructure) As String

        ' Shell layer counts are written as interior:exterior.
        Dim retStr As String = "Shell Layers: " & cs.GetNumberOfShellLayers(ShellLayerType.Interior) & ":" & cs.GetNumberOfShellLayers(ShellLayerType.Exterior) & vbCrLf
        retStr += "First core layer index: " & cs.GetFirstCoreLayerIndex & vbCrLf
        ' GetWidth and the layer widths are in Revit internal units (feet) before conversion.
        retStr += "Width: " & unitsNativetoProjDisplay(cs.GetWidth) & vbCrLf
        For Each csl As CompoundStructureLayer In cs.GetLayers
            retStr += "--LayerID: " & csl.LayerId & vbCrLf
            retStr += "--Material: " & getMatNamebyID(csl.MaterialId) & vbCrLf
            retStr += "--Function: " & csl.Function.ToString & vbCrLf
            retStr += "--Width: " & unitsNativetoProjDisplay(csl.Width).ToString & vbCrLf
            retStr += "--Is Core Layer: " & cs.IsCoreLayer(csl.LayerId) & vbCrLf

        Next

        Return retStr

    End Function

    ''' <summary>
    ''' Take the family parameterset and output the values for a particular type. If no type input, list all pars.
    ''' </summary>
    ''' <param name="famParas">The FamilyParameterSet AKA Parameters</param>
    ''' <param name="FamilyType">Optional FamilyType to list values for parameters that have values for those types</param>
    ''' <param name="Prefix">Adds a prefix to the parameter lines. Useful for CSV output.</param>
    ''' <param name="RepNull">Force a report of a null value if parameter has no value for the type</param>
    ''' <param name="localdoc">The document in which to work - defaults to MYactiveFam.famDoc</param>
    ''' <returns>A string containing the type parameters</returns>
    ''' <remarks></remarks>
    Shared Function listFamilyPars(ByVal famParas As FamilyParameterSet, Optional ByVal FamilyType As FamilyType = Nothing,
                                   Optional ByVal Prefix As String = "", Optional RepNull As Boolean = False,
                                   Optional ByVal localdoc As Autodesk.Revit.DB.Document = Nothing) As String

        ' Without a type only the names are listed, in set order and unsorted.
        If FamilyType Is Nothing Then
            'Just list the params by name
            Dim r As String = ""
            For Each par As FamilyParameter In famParas

                r += par.Definition.Name & vbCrLf
            Next
            Return (r)

        Else
            Dim ret As String = ""


            Dim famPValue As String
            Dim s As String
            Dim sortKey As String
            Dim famP As FamilyParameter
            Dim slout As New SortedList(Of String, String)
            Dim pGroup As String

            sortKey = ""
            For Each famP In famParas

                s = ""


                ' Parameters without a value for this type are skipped unless RepNull is set;
                ' they then report "null".
                If FamilyType.HasValue(famP) Or RepNull Then
                    s += Prefix
                    If famP.IsShared Then
                        Dim fpid As Guid = famP.GUID
                        Dim ss As String = fpid.ToString
                        s += "Shared Parameter"
                        ' The first letter of sortKey groups rows: shared, then project
                        ' (positive id), then built-in. The name follows, so two parameters of
                        ' the same kind and name make slout.Add throw out of this function.
                        sortKey = "S"
                    Else

                        If famP.Id.IntegerValue > 0 Then
                            s += "Project Parameter"
                            sortKey = "P"

                        Else
                            s += "BuiltInParameter"
                            sortKey = "B"

                        End If

                    End If
                    sortKey += famP.Definition.Name
                    famPValue = """" & famP.Definition.Name & """"

                    s += "," & famPValue
                    Dim isCat As Boolean = False

                    Select Case famP.StorageType

                        Case StorageType.String
                            If Not FamilyType.HasValue(famP) Then
                                s += ",""null"""
                            Else
                                s += "," & myWrap(FamilyType.AsString(famP), """", True, False)
                            End If
                        Case StorageType.Double
                            If Not FamilyType.HasValue(famP) Then
                                s += ",""null"""
                            Else
                                ' AsValueString formats with the document's display units
                                ' rather than the raw stored double.
                                s += "," & myWrap(FamilyType.AsValueString(famP), """", True, False)
                            End If
                        Case StorageType.Integer
                            If Not FamilyType.HasValue(famP) Then
                                s += ",""null"""
                            Else
                                Dim t2 As ForgeTypeId = famP.Definition.GetDataType
                                Dim s2 As String = t2.ToString
                                ' Yes/No parameters are stored as integers; 0 reads False, and
                                ' any other value reads True.
                                If famP.Definition.GetDataType = SpecTypeId.Boolean.YesNo Then
                                    If FamilyType.AsInteger(famP) = 0 Then
                                        s += ",False"
                                    Else
                                        s += ",True"
                                    End If

                                Else
                                    s += "," & FamilyType.AsInteger(famP).ToString
                                End If
                            End If
                        Case StorageType.ElementId
                            Dim idNo As ElementId = famP.Id
                            If idNo.IntegerValue >= 0 Then
                                Dim builtInCat As ForgeTypeId = famP.Definition.GetDataType
                                isCat = Category.IsBuiltInCategory(builtInCat)
                                Dim theType As String = famP.Definition.GetDataType.TypeId
                                Dim theGroup As ForgeTypeId = SpecTypeId.Reference.Material
                                Dim theDefinition As Definition = famP.Definition
                                If builtInCat = SpecTypeId.Reference.Material Then

                                    ' The default document is MYactiveFam.famDoc, so names
                                    ' resolve only when that is the family being listed.
                                    If localdoc Is Nothing Then
                                        localdoc = MYactiveFam.famDoc
                                    End If
                                    s += "," & myWrap(getMatNamebyIDFam(FamilyType.AsElementId(famP), localdoc), """", False, False)

                                Else

                                    If localdoc Is Nothing Then
                                        localdoc = MYactiveFam.famDoc
                                    End If
                                    Dim eltid As ElementId = FamilyType.AsElementId(famP)
                                    If Not eltid.Equals(ElementId.InvalidElementId) Then
                                        If localdoc.GetElement(eltid) IsNot Nothing Then

                                            s += "," & myWrap(localdoc.GetElement(eltid).Name, """", False, False)
                                        Else
                                            ' When the value id is invalid or not in the
                                            ' document, the parameter's own id is written
                                            ' instead of a name.
                                            s += "," & idNo.IntegerValue.ToString
                                        End If
                                    Else
                                        s += "," & idNo.IntegerValue.ToString
                                    End If

                                End If

                            Else
                                s += "," & idNo.IntegerValue.ToString

                            End If
                        Case Else
                            s += ",""Unexposed parameter"""


                    End Select

                    If isCat Then

                        Dim bic As BuiltInCategory = Category.GetBuiltInCategory(famP.Definition.GetDataType)
                        s += "," & LabelUtils.GetLabelForSpec(famP.Definition.GetDataType)

                    Else
                        ' GetLabelForSpec throws for data types that are not specs; the column
                        ' is then left out of this row.
                        Try
                            s += "," & LabelUtils.GetLabelForSpec(famP.Definition.GetDataType)
                        Catch ex As Exception

                        End Try
                    End If
                    ' Column order after the value: spec label, IsInstance, reporting,
                    ' read-only, group, formula (empty when none or not allowed), then
                    ' associated parameters.
                    s += "," & famP.IsInstance
                    If famP.IsReporting Then
                        s += ",Reporting"
                    Else
                        s += ",Non Reporting"
                    End If
                    pGroup = LabelUtils.GetLabelFor(famP.Definition.ParameterGroup)
                    s += "," & famP.IsReadOnly.ToString & "," & pGroup
                    If famP.CanAssignFormula Then
                        If famP.Formula IsNot Nothing Then
                            s += "," & myWrap(famP.Formula, """", False, False)


                        Else
                            s += ","
                        End If
                    Else
                        s += ","
                    End If
                    If famP.AssociatedParameters.Size > 0 Then
                        Dim pi As ParameterSetIterator = famP.AssociatedParameters.ForwardIterator()

                        While pi.MoveNext

                            Dim ap As Parameter = pi.Current
                            s += ",AssocParam " & ap.Definition.Name & ":" & ap.Element.Name


                        End While

                    End If
                    s += vbCrLf

                    slout.Add(sortKey, s)
                End If

            Next
            ' Rows come out in key order, not in set order.
            For Each slo In slout.Values
                ret += slo
            Next

            Return ret
        End If

    End Function


    Shared Function listFamilyTypes(ByRef familydoc As Autodesk.Revit.DB.Document, Optional prefix As String = "",
                                     Optional ByVal Detailed As Boolean = False, Optional ByVal RepNull As Boolean = False)

        If familydoc.IsFamilyDocument Then

            Dim famman As Autodesk.Revit.DB.FamilyManager = familydoc.FamilyManager
            Dim res As String = ""

            If Detailed = True Then
                res = "Family Types and Parameters:" & vbCrLf
            Else
                res = "Family Types:" & vbCrLf

            End If

            Dim fts As FamilyTypeSet = famman.Types
            Dim ft1 As FamilyTypeSetIterator
            ft1 = fts.ForwardIterator
            ' Reset places the iterator before the first type, so the first MoveNext returns
            ' it.
            ft1.Reset()
            ' More than 4 types always warns under ANZRS 8.03; a catalogue file at the checked
            ' path only changes the advice.
            If fts.Size > 4 Then
                If Not File.Exists(triml(familydoc.PathName, 3) & "txt") Then
                    res += prefix & "WARNING: ANZRS Section 8.03: More than 4 types. Consider using a catalogue file." & vbCrLf


                Else
                    res += prefix & "WARNING: ANZRS Section 8.03: More than 4 types but catalogue file exists. Remove types from family." & vbCrLf


                End If

            End If
            If fts.Size > 0 Then
                While ft1.MoveNext
                    Dim ft As FamilyType = ft1.Current

                    'List family type values against parameters
                    res += prefix & wrap(ft.Name, False, False, ",") & vbCrLf

                    If Detailed Then
                        ' listFamilyPars gets familydoc, so element names resolve against
                        ' the family being listed.
                        res += listFamilyPars(famman.Parameters, ft, prefix & wrap(ft.Name, True, False, ","), RepNull, familydoc) & vbCrLf

                    End If


                End While
            Else
                ' With no types, res is replaced, dropping the header and any warning.
                If Detailed = True Then
                    res = "No Types present" & vbCrLf
                Else
                    res = "No Detailed Types present" & vbCrLf
                End If
            End If
            Return res

        Else
            ' Non-family documents get a text line rather than Nothing, so callers can append
            ' the result directly.
            Return "Not a family" & vbCrLf
        End If
    End Function

End Class
#Enable Warning BC42104 ' Variable 'varname' is used before it has been assigned a value. A null reference exception could result at runtime.
#Enable Warning BC42314, BC42104, BC42105, BC42106, BC42107
#Enable Warning IDE1006 ' Naming Styles
