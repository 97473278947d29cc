' Shared Revit add-in helpers that check whether processes, project parameters, subcategories and
' views exist (optionally deleting or creating them), compare a file's Revit version with the
' running one, merge and intersect string arrays and parameter sets, and compare two materials.
' The Revit checks read the shared myActiveDoc.doc, myActiveUIDoc.uidoc and myActiveApp.app, so
' those must be set before calling them. Calls that delete a binding, element or create a
' subcategory change the document, which Revit allows only inside an open transaction owned by the
' caller. chkViewExists_Delete may commit and restart the caller's transaction passed in t.
Imports System.IO
Imports System.Windows.Forms
Imports System.Windows.Forms.TreeViewEventArgs
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB
Imports System.Collections

Partial Public Class Utils
    ''' <summary>
    ''' Scans running processes case-insensitively and stops at the first hit, filling procid and
    ''' retProc only then; with exactmatch the whole name must match, otherwise a substring is
    ''' enough, so "rev" matches a process named "Revit".
    ''' </summary>
    Public Shared Function chkProcessRunning(procName As String, Optional ByRef procid As String = Nothing, Optional exactmatch As Boolean = False, Optional ByRef retProc As Process = Nothing) As Boolean
        Dim p As Process
        For Each p In Process.GetProcesses
            If exactmatch Then
                If Not p.ProcessName.ToLower.Equals(procName.ToLower) Then Continue For
                procid = p.Id.ToString
                retProc = p
                Return True
            Else
                If p.ProcessName.ToLower.Contains(procName.ToLower) Then
                    procid = p.Id.ToString
                    retProc = p
                    Return True
                End If
            End If

        Next
        Return False
    End Function
    ''' <summary>
    ''' Compares the decimal text of each process id with procID, so procID must be written the same
    ''' way Integer.ToString writes it, without padding or spaces.
    ''' </summary>
    Public Shared Function chkProcessRunningbyID(procID As String) As Boolean
        Dim p As Process
        For Each p In Process.GetProcesses
            If p.Id.ToString = procID Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Looks up a project parameter binding by exact, case-sensitive definition name; returns True
    ''' when found, and also when it was then removed with delete set.
    ''' </summary>
    Public Shared Function chkProjParameter(parName As String, Optional delete As Boolean = False) As Boolean
        Dim bm As BindingMap = myActiveDoc.doc.ParameterBindings
        Dim it As DefinitionBindingMapIterator = bm.ForwardIterator
        While it.MoveNext
            Dim d As Autodesk.Revit.DB.Definition = it.Key
            If d.Name.Equals(parName) Then
                If delete Then
                    ' Removal is refused unless the "Project Parameters" workset is editable; the
                    ' message then shows what getWSIsEditable returns when called with True, and
                    ' the function returns False though the parameter exists.
                    If getWSIsEditable("Project Parameters", False, Nothing) = False Then
                        MsgBox("Project Parameters are not editable. Currently owned by " & getWSIsEditable("Project Parameters", True, Nothing))
                        Return False
                    End If
                    bm.Remove(d)
                End If
                Return True
            End If
        End While
        Return False


    End Function

    ''' <summary>
    ''' Returns Nothing when the file at path matches the running Revit version, otherwise text
    ''' naming the file's version or a failure message.
    ''' </summary>
    Public Shared Function chkRevitfileVersionMatches(path As String) As String
        Dim info As Autodesk.Revit.DB.BasicFileInfo = Autodesk.Revit.DB.BasicFileInfo.Extract(path)
        Dim t As New OpenRevitOleStorage.StructuredStorage.Storage(path)
        Dim ver As String = myActiveApp.app.VersionName

        ' When Extract gives no info, control reaches End Function and the function returns
        ' Nothing, the same as a match.
        If info IsNot Nothing Then
            If info.IsSavedInCurrentVersion Then
                Return Nothing
            Else
                Dim infover As String = info.GetDocumentVersion.ToString
                If String.IsNullOrWhiteSpace(infover) Then
                    Return "Unable to determine Revit Version"
                Else
                    ' The year is taken as the four characters starting at the first "2"; for
                    ' example a document version text ending in "2019" checked in an application
                    ' whose VersionName ends in "2021" returns "2019". Text without any "2" is
                    ' returned whole.
                    If infover.IndexOf("2") < 0 Then Return infover
                    Dim revitdocver = infover.Substring(infover.IndexOf("2"), 4)
                    Dim revitver = ver.Substring(ver.IndexOf("2"), 4)
                    If revitdocver = revitver Then
                        Return Nothing
                    Else
                        Return revitdocver
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Finds the category by case-insensitive name and reports whether it holds the named
    ''' subcategory, also case-insensitive; returns False when the category is missing or the
    ''' subcategory is missing and creatSub is off.
    ''' </summary>
    Public Shared Function chkSubCat(scatName As String, catName As String, Optional creatSub As Boolean = False) As Boolean

        Dim s As Settings = myActiveUIDoc.uidoc.Document.Settings
        For Each c As Category In s.Categories
            If c.Name.ToLower = catName.ToLower Then
                For Each sc As Category In c.SubCategories
                    If sc.Name.ToLower = scatName.ToLower Then Return True
                Next
                ' chkSubCat here reads the function's own return variable, which is still False at
                ' this point, so the test depends only on creatSub.
                If Not chkSubCat And creatSub Then
                    myActiveUIDoc.uidoc.Document.Settings.Categories.NewSubcategory(c, scatName)
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns True with retView set when a matching view exists and is left in place; returns
    ''' False with deleted set when the view was removed, or when nothing matched. vt left at its
    ''' default of 0 means any view type.
    ''' </summary>
    Public Shared Function chkViewExists_Delete(vName As String, Optional ByVal Delete As Boolean = False, Optional ByRef retView As Autodesk.Revit.DB.View = Nothing, Optional ByVal vt As ViewType = Nothing, Optional doc As Document = Nothing, Optional ByRef deleted As Boolean = False, Optional areaSchemeName As String = Nothing, Optional ByRef t As Transaction = Nothing, Optional shtNumber As String = Nothing) As Boolean
        If doc Is Nothing Then
            doc = myActiveDoc.doc
        End If
        ' Matching is case-insensitive; the loop below repeats the name test and adds the type,
        ' sheet number and area scheme filters.
        Dim els As List(Of Element) = New FilteredElementCollector(doc).OfClass(GetType(Autodesk.Revit.DB.View)).Where(Function(v) LCase(v.Name) = LCase(vName)).ToList

        For Each el As Autodesk.Revit.DB.View In els
            ' Sheets are further filtered by view type and, when shtNumber is given, by an exact
            ' sheet number.
            If TypeOf (el) Is ViewSheet Then
                Dim vs As ViewSheet = el
                If LCase(vs.Name) <> LCase(vName) Then Continue For
                If vt <> 0 AndAlso el.ViewType <> vt Then Continue For
                If shtNumber IsNot Nothing Then
                    If shtNumber <> vs.SheetNumber Then Continue For
                End If
            Else
                If LCase(el.Name) <> LCase(vName) Then Continue For
                If vt <> 0 AndAlso el.ViewType <> vt Then Continue For
                ' Area plans are kept only when their area scheme name equals areaSchemeName
                ' exactly, and only when a scheme name is supplied.
                If el.ViewType = ViewType.AreaPlan Then
                    If Not String.IsNullOrWhiteSpace(areaSchemeName) Then
                        Dim vp As ViewPlan = TryCast(el, ViewPlan)
                        If Not vp.AreaScheme.Name.Equals(areaSchemeName) Then
                            Continue For
                        End If
                    End If
                End If
            End If
            ' A successful delete returns False at once, so later views with the same name are not
            ' visited.
            If Delete Then
                Try
                    doc.Delete(el.Id)
                    deleted = True
                    Return False
                Catch ex As Exception
                    ' When the first delete throws and a transaction was supplied, it is committed
                    ' so makeViewInactive can run, then restarted before the second delete
                    ' attempt. Without t the exception is swallowed and the view is returned as
                    ' still existing.
                    If t IsNot Nothing Then
                        t.Commit()
                        If makeViewInactive(el) Then
                            Try
                                t.Start()
                                doc.Delete(el.Id)
                                deleted = True
                                Return False
                            Catch exx As Exception
                                retView = el
                                Return True
                            End Try
                        Else
                            ' The transaction is restarted on this branch as well, so the caller
                            ' gets it back in the started state.
                            t.Start()
                            retView = el
                            Return True
                        End If
                    End If

                End Try
            End If
            ' The first view that passes all filters wins.
            retView = el
            Return True

        Next
        Return False

    End Function

    ''' <summary>
    ''' Closes the first open UI view whose view name equals vname exactly (case-sensitive); returns
    ''' False only when Close throws, and True when no open view has that name.
    ''' </summary>
    Public Shared Function closeView(vname As String) As Boolean
        For Each uv As UIView In myActiveUIDoc.uidoc.GetOpenUIViews
            If ExtensionsModule.myGetElement(uv.ViewId, Nothing).Name = vname Then
                Try
                    uv.Close()
                    Return True
                Catch ex As Exception
                    Return False
                End Try

            End If

        Next

        Return True

    End Function

    ''' <summary>
    ''' Merges two string arrays. When either is Nothing the other array reference is returned
    ''' unchanged, without sorting or removing duplicates.
    ''' </summary>
    Public Shared Function combineArrays(arr1() As String, arr2() As String, Optional sorted As Boolean = True) As String()
        If arr1 Is Nothing Then
            If arr2 Is Nothing Then Return Nothing
            Return arr2
        Else
            If arr2 Is Nothing Then Return arr1
        End If
        ' A SortedList keyed by each string drops duplicates and orders the result; for example
        ' {"b","a"} and {"a","c"} give {"a","b","c"}.
        If sorted Then
            Dim newarr As New SortedList
            For i As Integer = 0 To arr1.GetUpperBound(0)
                If Not newarr.ContainsKey(arr1(i)) Then newarr.Add(arr1(i), arr1(i))
            Next
            For i As Integer = 0 To arr2.GetUpperBound(0)
                If Not newarr.ContainsKey(arr2(i)) Then newarr.Add(arr2(i), arr2(i))
            Next
            Dim retarr(newarr.Count - 1) As String
            For i As Integer = 0 To newarr.Count - 1
                retarr(i) = newarr.GetByIndex(i).ToString
            Next
            Return retarr
        Else
            ' Plain concatenation keeps duplicates and order: upper bounds 1 and 2 (two and three
            ' items) give an upper bound of 1+2+1=4, that is five slots.
            Dim retArr(arr1.GetUpperBound(0) + arr2.GetUpperBound(0) + 1) As String
            initArray(retArr, "")
            For i As Integer = 0 To arr1.GetUpperBound(0)
                retArr(i) = arr1(i)
            Next
            ' q starts just past the last arr1 slot so arr2 follows directly after it.
            Dim q As Integer = arr1.GetUpperBound(0) + 1
            For i As Integer = 0 To arr2.GetUpperBound(0)
                retArr(q) = arr2(i)
                q = q + 1
            Next
            Return retArr
        End If

    End Function
    ''' <summary>
    ''' Appends the 1-D array arr2 as one extra last row below the 2-D table arr1; with arr1 Nothing
    ''' the result is a single-row table holding arr2.
    ''' </summary>
    Public Shared Function combineArrays(arr1(,) As String, arr2() As String, Optional skipBlankRows As Boolean = False) As String(,)
        If arr1 Is Nothing Then
            If arr2 Is Nothing Then Return Nothing
            Dim retArr2(0, arr2.GetUpperBound(0)) As String
            For i = 0 To arr2.GetUpperBound(0)
                retArr2(0, i) = arr2(i)
            Next
            Return retArr2
        Else
            If arr2 Is Nothing Then Return arr1
        End If
        ' c is both the count of kept arr1 rows and the upper bound of the result's first
        ' dimension, which leaves exactly one extra row for arr2.
        Dim c As Integer = arr1.GetUpperBound(0) + 1
        If skipBlankRows Then
            c = 0
            For i As Integer = 0 To arr1.GetUpperBound(0)
                If Not String.IsNullOrWhiteSpace(arr1(i, 0)) Then c = c + 1
            Next

        End If
        ' Width is the wider of arr1's columns and arr2's items; cells a source doesn't reach keep
        ' what initArray put in them. Example: three arr1 rows with the middle one blank and
        ' skipBlankRows on gives c=2, rows 0 to 2, arr1 rows 0 and 2 into rows 0 and 1, arr2 into
        ' row 2.
        Dim arr3(c, Math.Max(arr1.GetUpperBound(1), arr2.GetUpperBound(0))) As String
        initArray(arr3, "", False)
        Dim n As Integer = 0
        For i As Integer = 0 To arr1.GetUpperBound(0)
            ' A row counts as blank only when its first column is empty or whitespace; the other
            ' columns are not checked.
            If String.IsNullOrWhiteSpace(arr1(i, 0)) And skipBlankRows Then
            Else
                For j As Integer = 0 To arr1.GetUpperBound(1)
                    arr3(n, j) = arr1(i, j)
                Next
                n = n + 1
            End If
        Next
        ' arr2 is always written into row n, even if it is blank and skipBlankRows is on.
        For j As Integer = 0 To arr2.GetUpperBound(0)
            arr3(n, j) = arr2(j)
        Next
        Return arr3
    End Function
    ''' <summary>
    ''' Stacks the rows of arr2 under those of arr1; when either table is Nothing the other is
    ''' returned as is.
    ''' </summary>
    Public Shared Function combineArrays(arr1(,) As String, arr2(,) As String, Optional skipBlankRows As Boolean = False) As String(,)
        If arr1 Is Nothing Then
            If arr2 Is Nothing Then Return Nothing
            Return arr2
        Else
            If arr2 Is Nothing Then Return arr1
        End If
        ' Upper bound of the combined rows: two rows and three rows give 1+2+1=4, that is five
        ' rows.
        Dim c As Integer = arr1.GetUpperBound(0) + arr2.GetUpperBound(0) + 1
        If skipBlankRows Then
            ' Starting at -1 makes the count of non-blank rows come out as an upper bound; with
            ' one blank row in each of the tables above, c ends at 2, giving three rows.
            c = -1
            For i As Integer = 0 To arr1.GetUpperBound(0)
                If Not String.IsNullOrWhiteSpace(arr1(i, 0)) Then c = c + 1
            Next
            For i As Integer = 0 To arr2.GetUpperBound(0)
                If Not String.IsNullOrWhiteSpace(arr2(i, 0)) Then c = c + 1
            Next
        End If

        ' Width is the wider of the two tables; blank-row detection for both tables looks only at
        ' column 0.
        Dim arr3(c, Math.Max(arr1.GetUpperBound(1), arr2.GetUpperBound(1))) As String
        initArray(arr3, "", False)
        Dim n As Integer = 0
        For i As Integer = 0 To arr1.GetUpperBound(0)
            If String.IsNullOrWhiteSpace(arr1(i, 0)) And skipBlankRows Then
            Else
                For j As Integer = 0 To arr1.GetUpperBound(1)
                    arr3(n, j) = arr1(i, j)
                Next
                n = n + 1
            End If
        Next
        For i As Integer = 0 To arr2.GetUpperBound(0)
            If String.IsNullOrWhiteSpace(arr2(i, 0)) And skipBlankRows Then
            Else
                For j As Integer = 0 To arr2.GetUpperBound(1)
                    arr3(n, j) = arr2(i, j)
                Next
                n = n + 1
            End If
        Next
        Return arr3
    End Function

    ''' <summary>
    ''' Paths containing ".." are resolved against homedir by joining with a backslash, so base and
    ''' "..\x" give base\..\x; any other path is returned unchanged, relative or not.
    ''' </summary>
    Public Shared Function combinePaths(homedir As String, filepath As String) As String
        Dim rp As String
        If filepath.Contains("..") Then
            rp = homedir & "\" & filepath
        Else
            rp = filepath
        End If
        Return rp
    End Function
    ''' <summary>
    ''' Appends every string of str to the combo box, optionally clearing it first and optionally
    ''' adding "(Pick)" before them so it comes first.
    ''' </summary>
    Public Shared Function comboBoxStuffer(str() As String, ByRef comboBox As System.Windows.Forms.ComboBox, Optional clear As Boolean = False, Optional addPick As Boolean = False) As Boolean
        If clear Then comboBox.Items.Clear()
        If addPick Then comboBox.Items.Add("(Pick)")
        For i As Integer = str.GetLowerBound(0) To str.GetUpperBound(0)
            comboBox.Items.Add(str(i))
        Next

    End Function

    ''' <summary>
    ''' Intersects (allVals False) or unites (allVals True) two parameter collections by parameter
    ''' id, optionally dropping read-only parameters, and returns a set ordered by parComparer.
    ''' </summary>
    Public Shared Function commonParSetVals(ps1 As ParameterSet, ps2 As SortedSet(Of Parameter), Optional allVals As Boolean = False, Optional writeableOnly As Boolean = False) As SortedSet(Of Parameter)

        Dim ss As New SortedSet(Of Parameter)(New parIDComparer)
        ' In intersect mode a Nothing ps1 returns ps2 itself, keeping its own comparer, and a
        ' Nothing ps2 keeps every ps1 parameter; writeableOnly is tested only on ps1 here.
        If Not allVals Then
            If ps1 Is Nothing Then
                If ps2 Is Nothing Then Return Nothing
                Return ps2
            End If
            For Each p1 As Parameter In ps1
                If p1.IsReadOnly And writeableOnly Then Continue For
                If ps2 Is Nothing Then
                    ss.Add(p1)
                    Continue For
                End If
                ' A ps1 parameter is kept when any ps2 parameter has the same integer id.
                For Each p2 As Parameter In ps2
                    If p1.Id.IntegerValue = p2.Id.IntegerValue Then ss.Add(p1)
                Next
            Next
        Else
            ' In union mode both inputs may be Nothing, giving an empty set, and the read-only
            ' filter applies to both; duplicates are judged by parIDComparer.
            If ps1 IsNot Nothing Then
                For Each p1 As Parameter In ps1
                    If p1.IsReadOnly And writeableOnly Then Continue For
                    If Not ss.Contains(p1) Then ss.Add(p1)
                Next
            End If
            If ps2 IsNot Nothing Then
                For Each p2 As Parameter In ps2
                    If p2.IsReadOnly And writeableOnly Then Continue For
                    If Not ss.Contains(p2) Then ss.Add(p2)
                Next
            End If
        End If

        ' The collected parameters are copied into a second set so the result is ordered by
        ' parComparer instead of by id.
        Dim toreturn As New SortedSet(Of Parameter)(New parComparer)
        For Each cp As Parameter In ss
            toreturn.Add(cp)
        Next
        Return toreturn

    End Function

    ''' <summary>
    ''' Intersects or unites two string arrays with case-sensitive matching, optionally sorted by
    ''' mySortArray, which is given ignoreFirstNRows.
    ''' </summary>
    Public Shared Function commonStringVals(ps1() As String, ps2() As String, Optional allVals As Boolean = False, Optional sorted As Boolean = False, Optional ignoreFirstNRows As Integer = 0) As String()
        Dim toreturn() As String


        Dim cf As Integer = 0
        If Not allVals Then
            If ps1 Is Nothing Then
                If ps2 Is Nothing Then
                    Return Nothing
                Else
                    Return ps2
                End If
            End If
            If ps2 Is Nothing Then
                Return ps1
            End If
            ' An empty input is treated like Nothing: the other array is returned unchanged, and
            ' two empty arrays give Nothing.
            If ps1.Count = 0 Then
                If ps2.Count = 0 Then Return Nothing
                Return ps2
            End If
            If ps2.Count = 0 Then Return ps1
            ' Intersection keeps ps1 order and any duplicates ps1 has; {"a","b","c"} with
            ' {"c","a"} gives {"a","c"}.
            Dim tp As List(Of String) = New List(Of String)
            Dim lst2 = ps2.ToList
            For Each p1 In ps1
                If lst2.Contains(p1) Then tp.Add(p1)
            Next
            toreturn = tp.ToArray
            cf = tp.Count
        Else
            ' Union allocates room for every input item, fills only first occurrences, then trims:
            ' {"a","b"} with {"b","c"} allocates four slots, fills three, cf becomes 3.
            cf = 0
            If ps1 Is Nothing And ps2 Is Nothing Then
                Return Nothing
            ElseIf ps1 Is Nothing And Not ps2 Is Nothing Then
                ReDim toreturn(ps2.Count - 1)
            ElseIf Not ps1 Is Nothing And ps2 Is Nothing Then
                ReDim toreturn(ps1.Count - 1)
            Else
                ReDim toreturn(ps1.Count + ps2.Count - 1)
            End If

            If Not ps1 Is Nothing Then
                For Each p1 In ps1
                    ' Contains also scans the not yet filled slots, which hold Nothing.
                    If Not toreturn.Contains(p1) Then
                        toreturn(cf) = p1
                        cf += 1
                    End If
                Next
            End If
            If Not ps2 Is Nothing Then
                For Each p2 In ps2
                    If Not toreturn.Contains(p2) Then
                        toreturn(cf) = p2
                        cf += 1
                    End If
                Next
            End If
        End If
        ' Trims the union to the items actually written; after an intersection the size is
        ' unchanged.
        ReDim Preserve toreturn(cf - 1)
        If sorted Then Return mySortArray(toreturn, ignoreFirstNRows) Else Return toreturn

    End Function

    ''' <summary>
    ''' Compares two materials and returns True only when names, colours, shading values, parameter
    ''' listings and appearance, structural and thermal assets all agree; retFailure receives the
    ''' differences, or a match message on success.
    ''' </summary>
    Public Shared Function compareMaterials(mat1 As Material, mat2 As Material, ByRef retFailure As String) As Boolean
        If mat1 Is Nothing OrElse mat2 Is Nothing Then
            retFailure = "No matching material"
            Return False
        End If
        If mat1.Name <> mat2.Name Then
            retFailure = "Names do not Match"
            Return False
        End If
        ' Both materials are first listed as one string each; the detailed per-parameter check
        ' below runs only when these differ or a property already differs.
        Dim s As String = ListPars(mat1.Parameters, "", True, False, False, Nothing, ",", False, "}", False, mat1.Document, False)
        Dim er As String = ListPars(mat2.Parameters, "", True, False, False, Nothing, ",", False, "}", False, mat2.Document, False)
        Dim failure As String = ""

        With mat1
            If Not myColCompare(mat1.Color, mat2.Color) Then failure &= vbTab & "Color Differs" & vbCrLf
            If Not myColCompare(.CutForegroundPatternColor, mat2.CutForegroundPatternColor) Then failure &= vbTab & "Cut Foreground Pattern Color Differs" & vbCrLf
            If Not myColCompare(.CutBackgroundPatternColor, mat2.CutBackgroundPatternColor) Then failure &= vbTab & "Cut Background Pattern Color Differs" & vbCrLf
            If Not myColCompare(.SurfaceForegroundPatternColor, mat2.SurfaceForegroundPatternColor) Then failure &= vbTab & "Surface Foreground Pattern Color Differs" & vbCrLf
            If Not myColCompare(.SurfaceBackgroundPatternColor, mat2.SurfaceBackgroundPatternColor) Then failure &= vbTab & "Surface Background Pattern Color Differs" & vbCrLf
            Dim s1, s2 As String
            If Not .UseRenderAppearanceForShading.Equals(mat2.UseRenderAppearanceForShading) Then failure &= vbTab & "Use Render Appearance Differs" & vbCrLf
            If Not .Shininess.Equals(mat2.Shininess) Then failure &= vbTab & "Shininess Differs" & vbCrLf
            If Not .Smoothness.Equals(mat2.Smoothness) Then failure &= vbTab & "Smothness Differs" & vbCrLf
            If Not .Transparency.Equals(mat2.Transparency) Then failure &= vbTab & "Transparency Differs" & vbCrLf

            ' Appended rather than assigned, so text the caller already had in retFailure stays in
            ' front.
            retFailure &= failure
            ' Any difference in the properties above also makes retFailure non-empty, so the
            ' function always returns from this block in that case, and failure is empty after it.
            If s <> er Or Not String.IsNullOrWhiteSpace(failure) = True Then
                Dim t1 As SortedList(Of String, String) = ListPars(mat1.Parameters, "", True, False, False, Nothing, ",", False, "}", True, mat1.Document, False)
                Dim t2 As SortedList(Of String, String) = ListPars(mat2.Parameters, "", True, False, False, Nothing, ",", False, "}", True, mat2.Document, False)
                ' Only mat1's parameters are walked, so a parameter present only in mat2 is not
                ' reported.
                For i As Integer = 0 To t1.Count - 1
                    Dim itm As String = t1.ElementAt(i).Key
                    If itm.Contains("ategory") Then
                        'category has already been check with color checks above.
                    Else
                        Dim v1 As String = t1.ElementAt(i).Value
                        Dim j As Integer = t2.IndexOfKey(itm)
                        If j < 0 Then
                            retFailure &= vbTab & "Parameter is not available in new material: " & wrap(itm, False, False, ",") & vbCrLf
                        Else
                            Dim v2 As String = t2.ElementAt(j).Value
                            If v1 <> v2 Then
                                retFailure &= vbTab & "Differing values for: " & wrap(itm, False, False, ",") & " - " & wrap(v1, False, False, ",") & " <> " & wrap(v2, False, False, ",") & vbCrLf
                            End If
                        End If
                    End If
                Next
                ' Adds the heading line in front of all collected differences before returning.
                If Not String.IsNullOrWhiteSpace(retFailure) Then
                    retFailure = "Materials in project differ from linked project" & vbCrLf & retFailure
                    Return False
                End If
            End If
            ' An appearance asset difference replaces retFailure with that text and stops before
            ' the asset checks.
            s1 = myAppearanceAssetCompare(mat1, mat2)
            If Not String.IsNullOrWhiteSpace(s1) Then
                retFailure = s1
                Return False
            End If

            ' s2 is reset before each asset check so each one reports only its own details.
            s2 = ""
            If Not myMaterialStruturalAssetCompare(mat1, mat2, s2) Then
                failure &= vbTab & "Structural Asset Information Differs" & vbCrLf & s2 & vbCrLf
            End If
            s2 = ""
            If Not myMaterialThermalAssetCompare(mat1, mat2, s2) Then
                failure &= vbTab & "Thermal Asset Information Differs" & vbCrLf & s2 & vbCrLf
            End If
            ' Success overwrites retFailure, so earlier caller text is dropped when the materials
            ' match.
            If Not String.IsNullOrWhiteSpace(failure) Then
                retFailure = failure
                Return False
            Else
                retFailure = vbTab & "Materials seem to match."
                Return True
            End If
        End With


    End Function

End Class
