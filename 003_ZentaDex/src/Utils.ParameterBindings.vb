' Helpers on the partial Utils class for Revit. They set graphic overrides on elements in a view,
' left-pad numbers with zeros, bind parameter definitions to categories in a document's
' BindingMap, find or create definitions in the shared parameter file, and let the user pick and
' order parameter lists in a form. Before binding, the binding functions check with
' getWSIsEditable that the "Project Parameters" workset can be edited. They start a transaction
' only when the document is not already modifiable, so they also work inside a transaction the
' caller already has open. The shared-parameter functions read the application's
' OpenSharedParameterFile. ParameterGetSharedDefinitionGroups and
' ParameterGetSharedDefinitionbyGuid change which file that is, and that application-wide setting
' affects every later lookup.
Option Explicit On

Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI


Imports System.IO
Imports IWshRuntimeLibrary 'For shortcut
Imports System.Windows.Forms
Imports ZentaDex.FilesFolders

Partial Public Class Utils
    'Overrides projection and cut line Color, Pattern and Weight for Elements in the given View
    Public Shared Function overrideElements(v As Autodesk.Revit.DB.View,
                                     es As ElementSet,
                                     Optional color() As Color = Nothing,
                                     Optional pattern As LinePatternElement = Nothing,
                                     Optional weight As Integer = -1) As Boolean
        Dim idlst As ICollection(Of ElementId) = New List(Of ElementId)
        ' i indexes color and advances once per non-null element, wrapping to 0 past the last
        ' entry. With three colors and five elements, the elements get colors 0, 1, 2, 0, 1.
        Dim i As Integer = 0
        For Each e As Element In es
            If (Not e Is Nothing) Then
                idlst.Clear()
                idlst.Add(e.Id)
                ' A new settings object is built for each element, so any field not set below
                ' keeps the default of a fresh OverrideGraphicSettings in the element's override
                ' for this view.
                Dim ogs As New OverrideGraphicSettings()
                If (Not color Is Nothing) Then
                    ogs.SetProjectionLineColor(color(i))
                End If
                If (Not pattern Is Nothing) Then
                    ogs.SetProjectionLinePatternId(pattern.Id)
                End If
                ' Weight -1 means leave the line weight alone; any value of 0 or more is passed to
                ' the setter as given.
                If (weight > -1) Then
                    ogs.SetProjectionLineWeight(weight)
                End If
                ' The same color, pattern and weight go to cut lines as to projection lines, so
                ' both look the same.
                If (Not color Is Nothing) Then
                    ogs.SetCutLineColor(color(i))
                End If
                If (Not pattern Is Nothing) Then
                    ogs.SetCutLinePatternId(pattern.Id)
                End If
                If (weight > -1) Then
                    ogs.SetCutLineWeight(weight)
                End If
                ' This modifies the document, so the caller must already have a transaction open;
                ' no transaction is started here.
                v.SetElementOverrides(e.Id, ogs)
                i += 1
                If (Not color Is Nothing AndAlso i > color.GetUpperBound(0)) Then
                    i = 0
                End If
            End If
        Next
        ' Returns True whenever the loop finishes; an exception from Revit propagates to the
        ' caller instead of giving False.
        Return True
    End Function
    ''' <summary>
    ''' PadLeft only adds zeros and never truncates: 7 with 3 places gives "007", and 12345 with 3
    ''' places stays "12345".
    ''' </summary>
    Public Shared Function padNum(i As Long, sPlaces As Integer) As String
        Return i.ToString.PadLeft(sPlaces, "0"c)
    End Function

    Public Shared Function padNum(i As String, sPlaces As Integer) As String
        Return i.PadLeft(sPlaces, "0"c)
    End Function


    ''' <summary>
    ''' l is the target width of the sign plus the integer part, and decimals are kept as they are.
    ''' "-7" with l=3: the sign is removed, l becomes 2, one zero is added, giving "-07". "3.5" with
    ''' l=3 gives "003.5".
    ''' </summary>
    Public Shared Function padStrNum(s1 As String, l As Integer) As String ' pads a number string with "0"s on left of string    
        Dim negMarker As Boolean = False
        If s1.Contains("-") Then
            negMarker = True
            s1 = s1.TrimStart("-"c)
        End If
        If s1.Contains(".") Then
            ' Adds the length of the "." and the fraction to the width, so only the integer part
            ' is padded. For "3.5", l goes from 3 to 3+3-1=5.
            l = l + s1.Length - s1.IndexOf(".")
        End If
        If negMarker Then
            ' The sign counts toward the width, so one fewer zero is added for negative numbers.
            l -= 1
        End If
        Dim i As Integer
        Dim k As Integer = l - Len(s1)
        ' When k is zero or negative the loop does not run and the string is returned unpadded.
        For i = 1 To k
            s1 = "0" + s1
        Next i
        If negMarker Then
            s1 = "-" & s1
        End If
        Return s1
    End Function



    ''' <summary>
    ''' Binds pDef to every category in defCats, as an instance binding or a type binding, under the
    ''' ForgeTypeId group parGroup. It returns the result of Insert or ReInsert. It returns False
    ''' when pDef is Nothing, when the workset is not editable, or when an exception is caught.
    ''' </summary>
    Public Shared Function ParameterAssociateToCategoriesForge(pDef As Definition,
                            defCats As CategorySet,
                            Optional toInstance As Boolean = False,
                            Optional localdoc As Document = Nothing,
                            Optional parGroup As ForgeTypeId = Nothing) As Boolean
        If localdoc Is Nothing Then
            localdoc = MYactiveUIDoc.uidoc.Document
        End If
        ' A missing group defaults to the Data group.
        If parGroup = Nothing Then parGroup = GroupTypeId.Data
        If pDef Is Nothing Then Return False
        If Not getWSIsEditable("Project Parameters", False, localdoc) Then
            ' The second call, with True, supplies the text shown after "owned by".
            MsgBox("Project Parameters are not editable. Currently owned by " & getWSIsEditable("Project Parameters", True, localdoc))
            Return False
        End If
        Dim pbind As BindingMap = localdoc.ParameterBindings
        If toInstance Then
            ' The binding object only lives in memory until Insert or ReInsert attaches it inside
            ' the transaction below.
            Dim instanceBinding As InstanceBinding = localdoc.Application.Create.NewInstanceBinding(defCats)
            Dim t As New Transaction(localdoc, "AddPar")
            Try
                ' A transaction is started only if none is open, and only a started one is
                ' committed, so a caller's transaction is neither ended nor nested.
                If (Not localdoc.IsModifiable) Then t.Start()
                Dim ret As Boolean
                ' A definition already in the map is rebound with ReInsert, which replaces its
                ' categories and kind; a new one is added with Insert.
                If Not pbind.Item(pDef) Is Nothing Then
                    ret = pbind.ReInsert(pDef, instanceBinding, parGroup)
                Else
                    ret = pbind.Insert(pDef, instanceBinding, parGroup)
                End If
                If (t.HasStarted()) Then t.Commit()
                Return ret
            Catch ex As Exception
                Debug.Print(ex.Message & ex.StackTrace)
                ' Disposing a started transaction that was not committed rolls back its changes;
                ' the exception is swallowed and the function falls through to return False.
                t.Dispose()
            End Try
        Else
            Dim typeBinding As TypeBinding = localdoc.Application.Create.NewTypeBinding(defCats)
            Dim t As New Transaction(localdoc, "AddPar")
            Try
                If (Not localdoc.IsModifiable) Then t.Start()
                Dim ret As Boolean
                If Not pbind.Item(pDef) Is Nothing Then
                    ret = pbind.ReInsert(pDef, typeBinding, parGroup)
                Else
                    ret = pbind.Insert(pDef, typeBinding, parGroup)
                End If
                If (t.HasStarted()) Then t.Commit()
                Return ret
            Catch ex As Exception
                Debug.Print(ex.Message & ex.StackTrace)
                t.Dispose()
            End Try
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same flow as ParameterAssociateToCategoriesForge, but the group is a BuiltInParameterGroup.
    ''' The INVALID default is passed straight to Insert or ReInsert instead of being replaced.
    ''' </summary>
    Public Shared Function ParameterAssociateToCategories(pDef As Definition,
                            defCats As CategorySet,
                            Optional toInstance As Boolean = False,
                            Optional localdoc As Document = Nothing,
                            Optional parGroup As BuiltInParameterGroup = BuiltInParameterGroup.INVALID) As Boolean
        If localdoc Is Nothing Then
            localdoc = MYactiveUIDoc.uidoc.Document
        End If
        If pDef Is Nothing Then Return False
        If Not getWSIsEditable("Project Parameters", False, localdoc) Then
            MsgBox("Project Parameters are not editable. Currently owned by " & getWSIsEditable("Project Parameters", True, localdoc))
            Return False
        End If
        Dim pbind As BindingMap = localdoc.ParameterBindings
        If toInstance Then
            Dim instanceBinding As InstanceBinding = localdoc.Application.Create.NewInstanceBinding(defCats)
            Dim t As New Transaction(localdoc, "AddPar")
            Try
                If (Not localdoc.IsModifiable) Then t.Start()
                Dim ret As Boolean
                If Not pbind.Item(pDef) Is Nothing Then
                    ret = pbind.ReInsert(pDef, instanceBinding, parGroup)
                Else
                    ret = pbind.Insert(pDef, instanceBinding, parGroup)
                End If
                If (t.HasStarted()) Then t.Commit()
                Return ret
            Catch ex As Exception
                Debug.Print(ex.Message & ex.StackTrace)
                t.Dispose()
            End Try
        Else
            Dim typeBinding As TypeBinding = localdoc.Application.Create.NewTypeBinding(defCats)
            Dim t As New Transaction(localdoc, "AddPar")
            Try
                If (Not localdoc.IsModifiable) Then t.Start()
                Dim ret As Boolean
                If Not pbind.Item(pDef) Is Nothing Then
                    ret = pbind.ReInsert(pDef, typeBinding, parGroup)
                Else
                    ret = pbind.Insert(pDef, typeBinding, parGroup)
                End If
                If (t.HasStarted()) Then t.Commit()
                Return ret
            Catch ex As Exception
                Debug.Print(ex.Message & ex.StackTrace)
                t.Dispose()
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Binds pDef to one built-in category. It always uses Insert, never ReInsert, and it catches
    ''' no exceptions: errors reach the caller, and the Using block disposes the transaction on the
    ''' way out.
    ''' </summary>
    Public Shared Function ParameterAssociateToCategory(pDef As Definition,
                            BuiltInCat As BuiltInCategory,
                            Optional toInstance As Boolean = False,
                            Optional localdoc As Document = Nothing,
                            Optional ParGroup As BuiltInParameterGroup = BuiltInParameterGroup.INVALID) As Boolean

        If Not getWSIsEditable("Project Parameters", False, localdoc) Then
            MsgBox("Project Parameters are not editable. Currently owned by " & getWSIsEditable("Project Parameters", True, localdoc))
            Return False
        End If
        ' This function falls back to MYactiveDoc.doc, while the set-based versions use
        ' MYactiveUIDoc.uidoc.Document.
        If localdoc Is Nothing Then
            localdoc = MYactiveDoc.doc
        End If

        Dim categories As CategorySet
        ' Create the category set for the binding
        categories = localdoc.Application.Create.NewCategorySet

        ' Get the Category that matches the built-in category
        Dim parcat As Category
        ' Looks up the document's Category object for the built-in category, which is then the
        ' only entry in the set.
        parcat = localdoc.Settings.Categories(BuiltInCat)

        categories.Insert(parcat)
        Dim pbind As BindingMap
        pbind = localdoc.ParameterBindings
        ' Bind the categories to the parameter 
        If toInstance Then
            ' The transaction is started only when the document is not already modifiable. The
            ' binding is created inside it, after the start.
            Using t1 As New Transaction(localdoc, "AddPar")
                If (Not localdoc.IsModifiable) Then t1.Start()
                Dim instanceBinding As InstanceBinding = localdoc.Application.Create.NewInstanceBinding(categories)
                Dim ret = pbind.Insert(pDef, instanceBinding, ParGroup)
                If (t1.HasStarted()) Then t1.Commit()
                Return ret
            End Using
        Else
            Using t2 As New Transaction(localdoc, "AddPar")
                If (Not localdoc.IsModifiable) Then t2.Start()
                Dim typeBinding As TypeBinding = localdoc.Application.Create.NewTypeBinding(categories)
                Dim ret = pbind.Insert(pDef, typeBinding, ParGroup)
                If (t2.HasStarted()) Then t2.Commit()
                Return ret
            End Using
        End If
    End Function


    ''' <summary>
    ''' Checks whether the current shared parameter file holds a group (IsGroup) or a parameter
    ''' named ParName, and can create it. The result is True when the item exists or was created.
    ''' retCreated is set True only on creation and False when an existing parameter is found.
    ''' </summary>
    Public Shared Function ParameterChkAddSharedParamToFileForge(ParName As String, Optional ByVal GrpName As String = "",
                                       Optional IsGroup As Boolean = False,
                                       Optional Create As Boolean = False,
                                       Optional parType As ForgeTypeId = Nothing,
                                       Optional silent As Boolean = False,
                                       Optional ByVal isHidden As Boolean = False,
                                       Optional ByRef retCreated As Boolean = False,
                                       Optional parDescription As String = "") As Boolean
        Dim sd As DefinitionFile
        ' Nothing is passed here as the document, unlike the binding functions, which pass
        ' localdoc.
        If Not getWSIsEditable("Shared Parameters", False, Nothing) Then
            If Not silent Then
                MsgBox("Shared parameters are not editable. Currently owned by " & getWSIsEditable("Shared Parameters", True, Nothing))
            End If
            Return False
        Else
            Dim triedfile As Boolean = False
' One retry only: if no shared parameter file opens, or opening throws, the ZentaDex file is
' attached and this label is re-entered once; triedfile stops a second loop and the user is told
' instead.
app:
            Try
                sd = MYactiveUIDoc.uidoc.Document.Application.OpenSharedParameterFile
                If sd Is Nothing Then
                    If Not triedfile Then
                        setSharedParameterFileToZentaDex(False, False, False)
                        triedfile = True
                        GoTo app
                    End If
                    If Not silent Then
                        MsgBox("ZentaDex requires a Shared parameter File to be attached to your project")
                    End If
                    Return False
                End If
            Catch ex As Exception
                If Not triedfile Then
                    setSharedParameterFileToZentaDex(False, False, False)
                    triedfile = True
                    GoTo app
                End If
                If Not silent Then
                    MsgBox("ZentaDex requires a Shared parameter File to be attached to your project")
                End If
                Return False
            End Try
            Try
                Dim sdg As DefinitionGroups = sd.Groups
                Dim sdgs As DefinitionGroup
                Dim s2 As Definition
                ' In group mode only group names are compared, case-insensitively, and definitions
                ' are skipped.
                For Each sdgs In sdg
                    If IsGroup Then
                        If LCase(sdgs.Name) = LCase(GrpName) Then
                            Return True
                        End If
                        Continue For
                    End If
                    For Each s2 In sdgs.Definitions
                        ' A parameter match in any group counts, whatever GrpName is, so an
                        ' existing name is never created a second time in another group.
                        If s2.Name.ToLower = ParName.ToLower Then
                            retCreated = False
                            Return True
                        End If
                    Next
                Next
                ' Reached only when nothing matched, so creation never duplicates a name found
                ' above.
                If Create Then
                    If IsGroup Then
                        Try
                            sdgs = sdg.Create(GrpName)
                            retCreated = True
                            Return True
                        Catch ex As Exception
                            Return False
                        End Try
                    End If
                    Try
                        ' In parameter mode the group must already exist. A failure here or in
                        ' Create is logged through writelog and returns False.
                        sdgs = sdg.Item(GrpName)
                        If parType Is Nothing Then
                            ' With no type given, the new parameter is a text parameter.
                            parType = SpecTypeId.String.Text
                        End If
                        Dim opt As ExternalDefinitionCreationOptions
                        opt = New ExternalDefinitionCreationOptions(ParName, parType)
                        ' isHidden maps to Visible=False on the created definition; the
                        ' description is set only when it is not blank.
                        opt.Visible = Not isHidden
                        If Not String.IsNullOrWhiteSpace(parDescription) Then
                            opt.Description = parDescription
                        End If
                        sdgs.Definitions.Create(opt)
                        retCreated = True
                        Return True
                    Catch ex As Exception
                        writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, True, False)
                        Return False
                    End Try
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox(ex.Message & vbCrLf & ex.StackTrace)
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Checks the active document's binding map; a Nothing definition gives False without touching
    ''' the map.
    ''' </summary>
    Public Shared Function parameterExistsInBindingMap(def As Definition) As Boolean
        Dim bm As BindingMap = MYactiveDoc.doc.ParameterBindings
        If Not def Is Nothing Then
            If bm.Contains(def) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Finds a definition by name, case-insensitively, in the current shared parameter file. An
    ''' empty gname searches all groups and returns the first match in the order the groups
    ''' enumerate. It returns Nothing when no file is open or nothing matches.
    ''' </summary>
    Public Shared Function ParameterGetSharedDefinition(pName As String, Optional gname As String = "") As Definition
        Dim sdgs As DefinitionGroup
        Dim sdf As DefinitionFile = MYactiveUIDoc.uidoc.Document.Application.OpenSharedParameterFile
        If sdf Is Nothing Then
            Return Nothing
        End If
        Dim sdg As DefinitionGroups = sdf.Groups

        For Each sdgs In sdg
            ' Both tests use And, which is not short-circuit, so both sides are evaluated; the
            ' result is the same as with AndAlso here.
            If (gname <> "" And LCase(sdgs.Name) = LCase(gname)) Or gname = "" Then
                Dim s2 As Definition
                For Each s2 In sdgs.Definitions
                    If s2.Name.ToLower = pName.ToLower Then
                        Return s2
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' The group names become one column of a two-dimensional array, which is passed to
    ''' advancedErrorlogbox.
    ''' </summary>
    Public Shared Function selectSharedParameterDefintionGroup(Optional fname As String = "") As String
        'shows a form to select a definition group that the parameters will be defined to
        'or the user will select or create a new group
        Dim grps As List(Of String) = New List(Of String)
        If String.IsNullOrWhiteSpace(fname) Then
            ' A blank fname defaults to the path of the file getSharedParsFile reports.
            fname = getSharedParsFile(Nothing, False).Filename
        End If
        ParameterGetSharedDefinitionGroups(fname, "", grps)
        Dim arr(grps.Count - 1, 0) As String
        For i = 0 To grps.Count - 1
            arr(i, 0) = grps(i)
        Next
        Dim ret As String = advancedErrorlogbox(arr, "Select Shared Parameter Group for parameters", "Select", ",", "Group", True, 1, vbCrLf, True, Nothing, False, 0, False, Nothing, True, True, False, Nothing, False, True, False, Nothing, Nothing, Nothing, False, "", Nothing, False)
        ' A return value of "2" is mapped to an empty string; any other value is returned as the
        ' chosen group.
        If ret <> "2" Then
            Return ret
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' pName is used as a shared parameter file path. It lists that file's group names into names,
    ''' which is always replaced with a new list. When the application's file is missing or differs,
    ''' the application is switched to pName and left on it afterwards.
    ''' </summary>
    Public Shared Function ParameterGetSharedDefinitionGroups(pName As String, Optional gname As String = "", Optional ByRef names As List(Of String) = Nothing) As DefinitionGroups
        names = New List(Of String)
        ' The first getSharedParsFile call only checks that a file is present; the second supplies
        ' its path for comparison.
        If getSharedParsFile(Nothing, True) Is Nothing OrElse pName <> getSharedParsFile(Nothing, False).Filename Then
            setSharedParameterFile(pName)
        End If
        Dim sdgs As DefinitionGroup
        Dim sdf As DefinitionFile = MYactiveUIDoc.uidoc.Document.Application.OpenSharedParameterFile
        If sdf Is Nothing Then
            ' On this return names is still the new empty list.
            Return Nothing
        End If
        Dim sdg As DefinitionGroups = sdf.Groups

        For Each sdgs In sdg
            names.Add(sdgs.Name)
        Next
        Return sdg
    End Function

    ''' <summary>
    ''' The original path is recorded only when a file was open before. If none was open, the
    ''' application stays on sharedParFile after the call.
    ''' </summary>
    Public Shared Function ParameterGetSharedDefinitionbyGuid(findGuid As Guid, sharedParFile As String) As Definition
        'Gets a shared parameter from the shared parameter file, 
        'finds based on the unique GUID
        'temporarily switches to the given shared parameter file and restores the original one
        Dim originalSharedParFile As String = Nothing
        Dim sdgs As DefinitionGroup
        Dim sdf As DefinitionFile = MYactiveUIDoc.uidoc.Document.Application.OpenSharedParameterFile
        ' The application's shared parameter file is switched only when it differs from
        ' sharedParFile; the original is restored on every return path.
        If sdf Is Nothing OrElse sdf.Filename <> sharedParFile Then
            If Not sdf Is Nothing Then
                originalSharedParFile = sdf.Filename
            End If
            MYactiveApp.app.SharedParametersFilename = sharedParFile
            sdf = MYactiveApp.app.OpenSharedParameterFile
        End If
        If sdf IsNot Nothing Then
            Dim sdg As DefinitionGroups = sdf.Groups
            For Each sdgs In sdg
                For Each s2 As ExternalDefinition In sdgs.Definitions
                    ' Comparing the lower-case string forms gives the same result as comparing the
                    ' two GUIDs directly.
                    If s2.GUID.ToString.ToLower.Equals(findGuid.ToString.ToLower) Then
                        If Not originalSharedParFile Is Nothing Then
                            'reset original file
                            MYactiveApp.app.SharedParametersFilename = originalSharedParFile
                        End If
                        Return s2
                    End If
                Next
            Next
        End If
        If Not originalSharedParFile Is Nothing Then
            'reset original file
            MYactiveApp.app.SharedParametersFilename = originalSharedParFile
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Builds a text listing of the file: one "File Name" line, then for each group a "Group Name"
    ''' line followed by that group's "Definition Name" lines. It returns an empty string when no
    ''' file is open.
    ''' </summary>
    Public Shared Function ParameterListSharedParams() As String
        Dim listOfItems As New System.Text.StringBuilder(500)
        Dim sdf As DefinitionFile = MYactiveUIDoc.uidoc.Document.Application.OpenSharedParameterFile
        If sdf Is Nothing Then
            Return listOfItems.ToString
        End If
        listOfItems.AppendLine("File Name: " & Convert.ToString(sdf.Filename))
        Dim sdg As DefinitionGroup
        For Each sdg In sdf.Groups
            listOfItems.AppendLine("Group Name: " & sdg.Name)
            Dim s2 As Definition
            For Each s2 In sdg.Definitions
                listOfItems.AppendLine("Definition Name: " & s2.Name)
            Next
        Next
        Return listOfItems.ToString
    End Function

    ''' <summary>
    ''' Shows ParsSelectOrderForm so the user can choose and order parameters from allpars. With
    ''' keepFirst, the first firstN entries of selectedPars are fixed and put back in front of the
    ''' user's choice. For example, selectedPars {A,B,C,D} with firstN=2 and a user list {D,X} gives
    ''' {A,B,D,X}. Cancel or an empty list returns selectedPars unchanged.
    ''' </summary>
    Public Shared Function parsSelect(allpars() As String, selectedPars() As String,
                               Optional keepFirst As Boolean = True,
                               Optional firstN As Integer = 0,
                               Optional regSaveSuffix As String = Nothing) As String()
        Dim pform As New ParsSelectOrderForm(True, "|", regSaveSuffix)
        Dim selectFrom() As String
        ' With firstN=0 this is an empty array, so nothing is kept in front.
        Dim firstNarr(firstN - 1) As String
        If keepFirst AndAlso Not selectedPars Is Nothing Then
            ReDim selectFrom(selectedPars.GetUpperBound(0) - firstN)
            For i = firstN To selectedPars.GetUpperBound(0)
                selectFrom(i - firstN) = selectedPars(i)
            Next
            ' ReDim Preserve allocates a new shorter array for firstNarr, so selectedPars itself
            ' keeps all its entries.
            firstNarr = selectedPars
            ReDim Preserve firstNarr(firstN - 1)
        Else
            selectFrom = selectedPars
        End If

        With pform
            listBoxStuffer(allpars, .lvAll, False, ",", ",", False)
            ' lvSelected is filled with all of selectedPars before delFromList runs, then filled
            ' with selectFrom, so the user sees only the entries that are not fixed.
            listBoxStuffer(selectedPars, .lvSelected, False, ",", ",", False)
            delFromList(.lvAll, .lvSelected)
            listBoxStuffer(selectFrom, .lvSelected, False, ",", ",", False)
            .Focus()
            If DialogResult.OK = pform.ShowDialog Then
                If (pform.lvSelected.Items.Count <> 0) Then
                    Dim a() As String
                    If keepFirst Then
                        a = firstNarr
                        ' ReDim Preserve makes a new array holding the fixed entries at
                        ' 0..firstN-1; the user's items fill the slots from firstN on.
                        ReDim Preserve a(pform.lvSelected.Items.Count + firstN - 1)

                        For z = 0 To pform.lvSelected.Items.Count - 1
                            a(z + firstN) = pform.lvSelected.Items(z)
                        Next
                    Else
                        ReDim a(pform.lvSelected.Items.Count - 1)
                        For z = 0 To pform.lvSelected.Items.Count - 1
                            a(z) = pform.lvSelected.Items(z)
                        Next
                    End If
                    Return a
                Else
                    ' An empty selected list counts as no change rather than as clearing the
                    ' selection.
                    Return selectedPars
                End If
            Else
                Return selectedPars
            End If
        End With
    End Function

End Class
