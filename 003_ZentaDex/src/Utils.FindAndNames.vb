' Helpers for a Revit add-in: confirming file overwrites, finding placed family instances by
' family or type name, listing files in a folder, pulling digit runs out of strings, searching the
' registry breadth-first, building names from parameter templates, reading view scale, listing
' add-in assembly versions, and collecting annotation categories and appearance assets. Several
' methods fall back to the shared MYactiveDoc.doc, MYactiveApp.app or MYactiveUIDoc.uidoc when no
' document is passed, so those must be set before the call. The two name generators share one
' template syntax: parameter names in angle brackets, or in paired double quotes, with literal
' text between them, and each value is read through GetSetParVal.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports DocumentFormat.OpenXml.Drawing.ChartDrawing
Imports System.Linq

Imports Microsoft.Win32
Imports Autodesk.RevitAddIns

Partial Public Class Utils


    ''' <summary>
    ''' Returns True when the caller may go ahead and write fname. For Excel files it first tries to
    ''' bring a window matching the name getFileNameOrPath derives from fname to the front; success
    ''' counts as the file being open and stops the write. An existing file needs a Yes answer. With
    ''' deleteFile it is also deleted, and a failed delete reports the error and returns False. A
    ''' file that does not exist returns True with no prompt.
    ''' </summary>
    Public Shared Function fileOverwrite(ByVal fname As String, Optional ByVal deleteFile As Boolean = False, Optional ByVal isExcelFile As Boolean = True) As Boolean
        If isExcelFile AndAlso windowUtils.windowToFront(getFileNameOrPath(fname, False, False), Nothing) Then
            MsgBox("The file is currently open, brought to front of windows. Please close the file and try again.")
            Return False
        End If
        If File.Exists(fname) Then
            If MsgBox("Overwrite " & fname, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ' Without deleteFile the existing file is left in place for the caller to
                ' overwrite.
                If deleteFile Then
                    Try
                        File.Delete(fname)
                        Return True
                    Catch ex As Exception
                        MsgBox("Unable to delete: " & wrap(fname, False, False, ",") & vbCrLf & ex.Message)
                        Return False
                    End Try
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End If
        'file doesn't exist
        Return True
    End Function

    ''' <summary>
    ''' Gathers FamilySymbol elements whose Name equals famName when typeName is blank, or equals
    ''' typeName otherwise, ignoring case. A FamilyInstanceFilter per matching symbol then collects
    ''' that symbol's placed instances. Symbols from different families that share a matching name
    ''' all contribute, because the family itself is never compared.
    ''' </summary>
    Public Shared Function findAllFamilyInstances(ByVal famName As String, Optional ByVal typeName As String = "", Optional ByVal document As Document = Nothing) As List(Of Element)

        If document Is Nothing Then document = MYactiveDoc.doc

        Dim collector As New FilteredElementCollector(document)
        collector = collector.OfClass(GetType(FamilySymbol))

        ' Lowercasing both the search names and each element name makes the comparison
        ' case-insensitive, e.g. "Door-Single" matches "door-single".
        famName = famName.ToLower
        typeName = typeName.ToLower
        Dim l As List(Of Element)
        If typeName = "" Then
            l = (From element As Element In collector Where element.Name.ToLower = famName Select element).ToList
        Else
            l = (From element As Element In collector Where element.Name.ToLower = typeName Select element).ToList
        End If

        Dim instances As New List(Of Element)
        For Each sym As Element In l
            Dim symid = sym.Id
            Dim familyInstanceFilter As FamilyInstanceFilter = New FamilyInstanceFilter(document, symid)
            Dim familyInstancesCollector As FilteredElementCollector = New FilteredElementCollector(document)
            Dim ii = familyInstancesCollector.WherePasses(familyInstanceFilter).ToElements()
            For Each i As Element In ii
                instances.Add(i)
            Next
        Next

        Return instances
    End Function

    ''' <summary>
    ''' Scans every FamilyInstance once and compares names case-sensitively. A blank typeName keeps
    ''' every instance whose family is famName. Otherwise both the symbol name and the family name
    ''' must match, so same-named types in other families are excluded, unlike
    ''' findAllFamilyInstances.
    ''' </summary>
    Public Shared Function findAllFamilyInstancesA(ByVal famName As String, Optional ByVal typeName As String = "", Optional ByVal document As Document = Nothing) As List(Of Element)

        If document Is Nothing Then document = MYactiveDoc.doc

        Dim collector As New FilteredElementCollector(document)
        collector = collector.OfClass(GetType(FamilyInstance))
        Dim instances As New List(Of Element)

        For Each i As FamilyInstance In collector
            If typeName = "" Then
                If i.Symbol.Family.Name = famName Then instances.Add(i)
            Else
                If i.Symbol.Name = typeName Then
                    If i.Symbol.Family.Name = famName Then instances.Add(i)
                End If
            End If

        Next
        Return instances
    End Function

    ''' <summary>
    ''' Returns Nothing when DirName does not exist, and an empty array when nothing matches; both
    ''' cases show a message unless quiet is set. With ignoreRevitVersions, names shaped like
    ''' "*.####.???" (a dot, four digits, a dot, a three-character extension) are dropped, so
    ''' "Model.0003.rvt" is removed and "Model.rvt" is kept.
    ''' </summary>
    Public Shared Function findfiles(ByVal DirName As String, ByVal SearchFor As String,
                              Optional ByVal mySearchOp As SearchOption = SearchOption.AllDirectories,
                              Optional ByVal quiet As Boolean = False,
                              Optional ByVal ignoreRevitVersions As Boolean = False) As FileInfo()

        Dim res4 As List(Of String) = New List(Of String)
        Dim myDocs As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)

        If Not Directory.Exists(DirName) Then
            If Not quiet Then
                MsgBox("The folder " & DirName & " does not exist." & vbLf)
            End If
            Return Nothing
        End If

        Dim d As DirectoryInfo = New DirectoryInfo(DirName)
        Dim files As FileInfo() = d.GetFiles(SearchFor, mySearchOp)

        If files.Length = 0 Then
            If Not quiet Then MsgBox("No files match criteria " & wrap(DirName, True, False, ",") & wrap(SearchFor, False, False, ","))
        End If
        ' Without the filter flag the raw GetFiles result is returned as it is.
        If Not ignoreRevitVersions Then Return files
        Dim fs As List(Of FileInfo) = New List(Of FileInfo)
        For i As Integer = 0 To files.GetUpperBound(0)
            If Not (files(i).Name Like "*.####.???") Then
                fs.Add(files(i))
            End If
        Next
        Return fs.ToArray
    End Function

    'finds the first set of digits and any points enclosed in the digits
    Public Shared Function findFirstNum(ByVal str As String, Optional ByVal Start As Long = 1) As String
        ' Blank input gives Nothing, and a string IsNumeric accepts whole is returned unchanged.
        If String.IsNullOrWhiteSpace(str) Then Return Nothing
        If IsNumeric(str) Then Return str
        Dim x As Long = -1
        Dim xEnd As Long = 0
        Dim foundFirst As Boolean = False
        Dim foundPoint As Boolean = False
        If str.Length < 1 Then Return Nothing
        ' Start is 1-based, so the scan begins at index Start-1. A point is kept only after a
        ' digit and only once, so "abc12.5x" gives "12.5", "v1.2.3" gives "1.2", and "ab3." gives
        ' "3." with the trailing point. The first character that fails the test after a run has
        ' begun ends the scan.
        For j As Long = Start - 1 To Len(str) - 1
            If (str(j) Like "#" Or ((str(j) = ".") And foundFirst And Not foundPoint)) Then
                If str(j) = "." Then foundPoint = True
                If Not foundFirst Then
                    foundFirst = True
                    x = j
                    xEnd = j
                End If
                xEnd = j
            ElseIf foundFirst Then
                Exit For
            End If
        Next
        If x >= 0 Then
            Return str.Substring(x, xEnd - x + 1)
        Else
            Return Nothing
        End If
    End Function

    'finds the last set of digits and any points enclosed in the digits
    Public Shared Function findLastNum(ByVal str As String, Optional ByVal Start As Long = 1, Optional ByVal dotAsSeperator As Boolean = False) As String
        ' Scans right to left, so x holds the rightmost index of the run and xEnd the leftmost,
        ' which is why the substring starts at xEnd.
        If String.IsNullOrWhiteSpace(str) Then Return Nothing
        ' With dotAsSeperator the numeric shortcut is skipped so that points are still treated as
        ' separators.
        If IsNumeric(str) And Not dotAsSeperator Then Return str
        Dim x As Long = -1
        Dim xEnd As Long = 0
        Dim foundFirst As Boolean = False
        If str.Length < 1 Then Return Nothing
        ' Points are accepted only after a digit has been found and without a limit on their
        ' count, so "v1.2.3" gives "1.2.3" and "a.5" gives ".5". With dotAsSeperator, "v1.2.3"
        ' gives "3". And binds tighter than Or here, so a digit always qualifies.
        For j As Long = Len(str) - 1 To Start - 1 Step -1
            If (str(j) Like "#" Or (str(j) = ".") And foundFirst And Not dotAsSeperator) Then
                If Not foundFirst Then
                    foundFirst = True
                    x = j
                    xEnd = j
                End If
                xEnd = j
            ElseIf foundFirst Then
                Exit For
            End If
        Next
        If x >= 0 Then
            Return str.Substring(xEnd, x - xEnd + 1)
        Else
            Return Nothing
        End If
    End Function

    'searches the keys below start level by level and returns the first one named 'find' (that has the subkey subKeyReq, if given)
    Public Shared Function findRegistrySubKey(ByVal start As RegistryKey, ByVal find As String, Optional ByVal subKeyReq As String = Nothing) As RegistryKey
        ' Walks one level at a time below start, matching the name getFileNameOrPath extracts from
        ' each key's full path against find, case-sensitively. The start key itself is never
        ' tested or closed. When subKeyReq is given, a candidate must be able to open that child,
        ' which is closed again at once. The returned key stays open and belongs to the caller.
        Dim rs As IList(Of RegistryKey) = getRegistrySubKeys(start)
        While rs.Count > 0
            For Each y As RegistryKey In rs
                If getFileNameOrPath(y.ToString, False, False) = find Then
                    If Not subKeyReq Is Nothing Then
                        Dim req As RegistryKey = y.OpenSubKey(subKeyReq)
                        If req Is Nothing Then Continue For
                        req.Close()
                    End If
                    ' The other keys at this level are closed and only the match is kept open.
                    closeRegistryKeys(rs, y)
                    Return y
                End If
            Next
            ' Collects the next level's children, closing each parent once its children are
            ' listed. The search ends with Nothing when a level has no children.
            Dim rs2 As IList(Of RegistryKey) = New List(Of RegistryKey)
            For Each y As RegistryKey In rs
                For Each yy As RegistryKey In getRegistrySubKeys(y)
                    rs2.Add(yy)
                Next
                y.Close()
            Next
            rs = rs2
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Keys are compared by reference, so only the exact instance in keep survives.
    ''' </summary>
    Private Shared Sub closeRegistryKeys(ByVal keys As IList(Of RegistryKey), ByVal keep As RegistryKey)
        For Each k As RegistryKey In keys
            If k IsNot keep Then k.Close()
        Next
    End Sub

    ''' <summary>
    ''' A blank template gives "" when canbeblank is set, and the element name otherwise.
    ''' blankParValsFound is only ever set to True here, so the caller must start it as False.
    ''' </summary>
    Public Shared Function generateParameterisedName(ByVal ee As Element, ByVal pars As String, Optional ByVal canbeblank As Boolean = False, Optional ByRef blankParValsFound As Boolean = False) As String
        If String.IsNullOrWhiteSpace(pars) Then
            If canbeblank Then Return ""
            Return ee.Name
        End If
        Dim varDelim(10) As String
        Dim varText(10) As String
        Dim preDel As String = "<"
        Dim postDel As String = ">"
        ' With no "<" present, double quotes are turned alternately into "<" and ">", so "Type
        ' Name"_"Mark" in quotes becomes <Type Name>_<Mark>.
        If pars.Contains("<") = False Then
            Dim gt As Boolean = True
            Dim npars As String = ""
            For i As Integer = 0 To pars.Length - 1
                If pars(i) = Chr(34) Then
                    If gt = True Then
                        npars = npars & "<"
                        gt = False
                    Else
                        npars = npars & ">"
                        gt = True
                    End If
                Else
                    npars = npars & pars(i)
                End If
            Next
            pars = npars
        End If
        Dim fv As Integer = pars.IndexOf(preDel)
        Dim indx As Integer = 0
        ' A template without placeholders is returned as literal text.
        If fv = -1 Then Return pars
        Dim Prefix As String = pars.Substring(0, fv)
        ' Each pass stores one trimmed placeholder name in varDelim and the text up to the next
        ' "<" in varText. Setting i to ei-1 makes the next pass search from ei. Example:
        ' "Wall-<Type Name>_<Mark>" gives Prefix "Wall-", varDelim "Type Name" and "Mark", and
        ' varText "_" and "".
        For i As Integer = 0 To pars.Length
            Dim si As Integer = pars.IndexOf(preDel, i)
            If si = -1 Then Exit For
            Dim ei As Integer = pars.IndexOf(postDel, si + 1)
            varDelim(indx) = pars.Substring(si + 1, ei - si - 1).Trim
            Dim sj As Integer = pars.IndexOf(preDel, ei + 1)
            If sj > 0 Then
                ' Adjacent placeholders such as "<A><B>" leave varText empty for the first one.
                If sj - 1 = ei Then
                    i = ei - 1
                Else
                    varText(indx) = pars.Substring(ei + 1, sj - ei - 1)
                    i = ei - 1
                End If
            Else
                varText(indx) = pars.Substring(ei + 1)
                Exit For
            End If
            indx += 1
        Next

        Dim res As String = Prefix

        ' Only the first seven placeholder slots are used in the output.
        For j As Integer = 0 To 6
            If varDelim(j) IsNot Nothing Then
                ' A placeholder named None is skipped together with the literal text that follows
                ' it.
                If varDelim(j) <> "None" Then
                    'With name text_parameter, <name> makes no sense, use <Mark> if really required
                    Dim x As String = GetSetParVal(ee, varDelim(j), "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                    If String.IsNullOrWhiteSpace(x) Then blankParValsFound = True
                    res = res & x & varText(j)
                End If
            End If
        Next

        Return res
    End Function

    Public Shared Function generateParameterisedViewName(ByVal view As View, ByVal pars As String, Optional ByVal asFileName As Boolean = False) As String
        ' A blank template gives the view name. Non-sheet views use generateParameterisedName,
        ' with optional file-name cleanup through myValidFileName.
        If String.IsNullOrWhiteSpace(pars) Then Return view.Name
        If Not view.ViewType.Equals(ViewType.DrawingSheet) Then
            Dim res As String = generateParameterisedName(view, pars)
            If asFileName Then res = myValidFileName(res)
            Return res
        Else
            ' Sheets parse the template the same way as generateParameterisedName, but handle
            ' revision placeholders separately and do not report blank values.
            Dim varDelim(10) As String
            Dim varText(10) As String
            Dim startDel As String = "<"
            Dim endDel As String = ">"
            If pars.Contains("<") = False Then
                Dim gt As Boolean = True
                Dim npars As String = ""
                For i As Integer = 0 To pars.Length - 1
                    If pars(i) = Chr(34) Then
                        If gt = True Then
                            npars = npars & "<"
                            gt = False
                        Else
                            npars = npars & ">"
                            gt = True
                        End If
                    Else
                        npars = npars & pars(i)
                    End If
                Next
                pars = npars
            End If
            Dim fv As Integer = pars.IndexOf(startDel)
            Dim indx As Integer = 0
            If fv = -1 Then Return If(asFileName, myValidFileName(pars), pars)
            Dim Prefix As String = pars.Substring(0, fv)
            For i As Integer = 0 To pars.Length
                Dim si As Integer = pars.IndexOf(startDel, i)
                If si = -1 Then Exit For
                Dim ei As Integer = pars.IndexOf(endDel, si + 1)
                varDelim(indx) = pars.Substring(si + 1, ei - si - 1).Trim
                Dim sj As Integer = pars.IndexOf(startDel, ei + 1)
                If sj > 0 Then
                    If sj - 1 = ei Then
                        i = ei - 1
                    Else
                        varText(indx) = pars.Substring(ei + 1, sj - ei - 1)
                        i = ei - 1
                    End If
                Else
                    varText(indx) = pars.Substring(ei + 1)
                    Exit For
                End If
                indx += 1
            Next
            ' Current Revision is read once before the loop. A numeric value goes through padNum
            ' with width 2, and that same value fills every placeholder containing "Current
            ' Revision".
            Dim x = GetSetParVal(view, "Current Revision", "NotSet",,,, , False,,, False, , , False)
            If IsNumeric(x) Then x = padNum(CInt(x), 2)
            Dim res As String = Prefix
            For j As Integer = 0 To 6
                If varDelim(j) IsNot Nothing Then
                    If varDelim(j).Contains("Current Revision") Then
                        res = res & x & varText(j)
                        Continue For
                    End If
                    If varDelim(j) <> "None" Then
                        'With name text_parameter, <name> makes no sense, use <Mark> if really required
                        res = res & GetSetParVal(view, varDelim(j), "NotSet",,, False, , False,,, False, Nothing, , False) & varText(j)
                    End If
                End If
            Next
            If asFileName Then res = myValidFileName(res)
            Return res
        End If
    End Function
    ''' <summary>
    ''' Reads the View Scale parameter as text through GetSetParVal. CDbl throws
    ''' InvalidCastException when that text is not numeric.
    ''' </summary>
    Public Shared Function getActiveViewScale(ByVal v As View) As Double
        Return CDbl(GetSetParVal(v, "View Scale", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False))
    End Function

    ' returns a dictionary with all addins registered in the current user and all users addin folders against their versions
    Public Shared Function getAddinVersions(Optional ByVal searchfor As String = Nothing, Optional ByRef returnVersionInfo As String = Nothing) As Dictionary(Of String, String)
        ' Loop pass 0 reads the current-user add-in folder and pass 1 the all-users folder. For
        ' every application, command and DB application entry in each manifest, the file version
        ' of its assembly, located relative to that folder, is stored under the assembly's name
        ' from getFileNameOrPath.
        Dim m As New Dictionary(Of String, String)
        Dim addinsLoc = ""
        For loc As Integer = 0 To 1
            If loc = 0 Then
                addinsLoc = MYactiveApp.app.CurrentUserAddinsLocation
            End If
            If loc = 1 Then
                addinsLoc = MYactiveApp.app.AllUsersAddinsLocation
            End If

            Dim err = New Dictionary(Of String, String)
            Dim manifests As List(Of RevitAddInManifest) = AddInManifestUtility.GetRevitAddInManifests(addinsLoc, err)

            For Each manifest As RevitAddInManifest In manifests
                Dim x = manifest.AddInApplications
                Dim x1, x2, x3, x4 As String
                For Each v As RevitAddInApplication In x
                    x1 = getFileVersion(combinePaths(addinsLoc, v.Assembly))
                    x2 = getFileNameOrPath(v.Assembly, False, False)
                    ' Dictionary.Add throws on a repeated key, so duplicates get "_Copy" appended
                    ' until they are unique: a second "Tool" becomes "Tool_Copy", and a third
                    ' becomes "Tool_Copy_Copy".
                    While m.ContainsKey(x2)
                        x2 = x2 & "_Copy"
                    End While
                    m.Add(x2, x1)
                Next
                Dim z As List(Of RevitAddInCommand) = manifest.AddInCommands
                For Each v As RevitAddInCommand In z
                    x3 = getFileVersion(combinePaths(addinsLoc, v.Assembly))
                    x4 = getFileNameOrPath(v.Assembly, False, False)
                    While m.ContainsKey(x4)
                        x4 = x4 & "_Copy"
                    End While
                    m.Add(x4, x3)
                Next
                Dim zz = manifest.AddInDBApplications
                For Each v As RevitAddInDBApplication In zz
                    Dim x5 As String = getFileVersion(combinePaths(addinsLoc, v.Assembly))
                    Dim x6 As String = getFileNameOrPath(v.Assembly, False, False)
                    While m.ContainsKey(x6)
                        x6 = x6 & "_Copy"
                    End While
                    m.Add(x6, x5)
                Next
            Next
        Next
        Dim searchResults As New Dictionary(Of String, String)
        ' With searchfor, only keys containing it case-insensitively are returned. Otherwise the
        ' full map is returned.
        If Not String.IsNullOrWhiteSpace(searchfor) Then
            For i As Integer = 0 To m.Count - 1
                If m.ElementAt(i).Key.ToLower.Contains(searchfor.ToLower) Then
                    searchResults.Add(m.ElementAt(i).Key, m.ElementAt(i).Value)
                    ' returnVersionInfo is written only when the caller passed a non-Nothing value
                    ' such as "". With several matches it ends up holding the version of the last
                    ' one.
                    If Not returnVersionInfo Is Nothing Then
                        returnVersionInfo = m.ElementAt(i).Value
                    End If
                End If
            Next
            Return searchResults
        End If
        Return m
    End Function

    'returns the annotation categories whose visibility can be controlled in a floor plan (or the first view), optionally with their sub categories
    Public Shared Function getAllAnnotationCats(Optional ByVal ListSubCats As Boolean = False) As CategorySet
        ' Returns Nothing when there is no active document. Visibility is tested against the first
        ' floor plan, or against the first view of any type when there is no floor plan.
        If MYactiveDoc.doc Is Nothing Then Return Nothing
        Dim x As Settings = MYactiveDoc.doc.Settings

        Dim annoCat As CategorySet = MYactiveUIDoc.uidoc.Document.Application.Create.NewCategorySet
        Dim v As ViewPlan = getFirstView(Nothing, ViewType.FloorPlan)
        If v Is Nothing Then v = getFirstView()

        For Each cat As Category In x.Categories
            If cat.CategoryType.Equals(CategoryType.Annotation) Then
                If cat.AllowsVisibilityControl(v) Then
                    annoCat.Insert(cat)
                    ' Subcategories are added without their own visibility check, whenever their
                    ' parent qualifies.
                    If ListSubCats = True Then
                        For Each sub_cat As Category In cat.SubCategories
                            annoCat.Insert(sub_cat)
                        Next
                    End If
                End If
            End If
        Next
        Return annoCat
    End Function
    Public Shared Function getAllAppearanceAssetsInDocument(Optional ByVal doc As Document = Nothing) As List(Of AppearanceAssetElement)
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim a As FilteredElementCollector = New FilteredElementCollector(doc)
        Dim e As ICollection(Of Element) = a.OfClass(GetType(AppearanceAssetElement)).ToElements()

        Dim eParams As List(Of AppearanceAssetElement) = New List(Of AppearanceAssetElement)
        ' Iterating the collector yields only appearance assets, because OfClass applied its
        ' filter to the collector itself.
        For Each ee As AppearanceAssetElement In a
            eParams.Add(ee)
        Next

        Return eParams
    End Function

End Class
