Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.Revit.DB

Partial Public Class Utils


    ''' <summary>
    ''' Returns the chosen path, or folder &amp; filename on cancel. folder should end with a
    ''' separator, since cancel joins the two directly. When filename holds a full path and
    ''' folder is Nothing, cancel returns filename unchanged.
    ''' </summary>
    Public Shared Function browseForFile(filename As String, folder As String, Optional message As String = "Select file", Optional openExistingFile As Boolean = False, Optional overWritePrompt As Boolean = False, Optional filetype As String = "Text", Optional suffix As String = "txt", Optional multiSelect As Boolean = False, Optional ByRef files() As String = Nothing) As String
        If (filename Is Nothing) Then
            filename = ""
        End If

        ' Falls back to the last used folder only when filename carries no directory part of
        ' its own.
        If folder Is Nothing And Not filename.Contains("\") Then
            folder = Command.arSaveTo
        End If

        Dim fname = filename
        Dim fDir = folder
        Dim filepath As String

        ' A directory inside filename overrides the folder argument for the dialog's starting
        ' directory.
        If filename.Contains("\") Then
            fname = getFileNameOrPath(filename, False, False)
            fDir = getFileNameOrPath(filename, True, False)
        End If

        If openExistingFile Then
            ' With the default arguments the filter reads "Text(*.txt)|*.txt|All files
            ' (*.*)|*.*".
            Dim openFileDialog1 As New System.Windows.Forms.OpenFileDialog With {
                .Multiselect = multiSelect,
                .InitialDirectory = fDir,
                .FileName = fname,
                .Title = message,
                .Filter = filetype & "(*." & suffix & ")|*." & suffix & "|All files (*.*)|*.*"
            }
            If openFileDialog1.ShowDialog() <> DialogResult.Cancel Then
                ' The chosen directory is stored with a trailing slash, so the next call with
                ' no folder starts there.
                Command.arSaveTo = addSlashtoFolder(getFileNameOrPath(openFileDialog1.FileName, True, False))
                getSetSaveToPath(True)
                ' files is set only for multi-select. Otherwise the caller's array is left as
                ' passed.
                If multiSelect Then files = openFileDialog1.FileNames
                filepath = openFileDialog1.FileName
            Else
                filepath = folder & filename
            End If
        Else
            Dim saveFileDialog1 As New System.Windows.Forms.SaveFileDialog With {
                .InitialDirectory = fDir,
                .FileName = fname,
                .OverwritePrompt = overWritePrompt,
                .Title = message,
                .Filter = filetype & "(*." & suffix & ")|*." & suffix & "|All files (*.*)|*.*"
            }
            If saveFileDialog1.ShowDialog() <> DialogResult.Cancel Then
                Command.arSaveTo = addSlashtoFolder(getFileNameOrPath(saveFileDialog1.FileName, True, False))
                getSetSaveToPath(True)
                filepath = saveFileDialog1.FileName
            Else
                filepath = folder & filename
            End If
        End If

        Return filepath
    End Function
    ''' <summary>
    ''' Anything other than OK returns foldName unchanged and sets aborted to True.
    ''' </summary>
    Public Shared Function browseForFolder(foldName As String, Optional promptString As String = "Select the folder to be used", Optional ByRef aborted As Boolean = False) As String
        Dim ans As String

        Dim selectProjectFolderDialog As New FolderBrowserDialog With {
            .Description = promptString,
            .SelectedPath = foldName
        }
        If selectProjectFolderDialog.ShowDialog() = DialogResult.OK Then
            aborted = False
            ans = selectProjectFolderDialog.SelectedPath
        Else
            aborted = True
            ans = foldName
        End If
        Return ans
    End Function
    ''' <summary>
    ''' Builds one line of "{"-separated fields ending in a line break, e.g.
    ''' "Walls{True{True{...{NoParent{".
    ''' </summary>
    Public Shared Function catVals(cat As Category) As String
        Dim st As String

        st = cat.Name & "{"
        st += CStr(cat.AllowsBoundParameters) & "{"
        st += CStr(cat.AllowsVisibilityControl(MYactiveDoc.doc.ActiveView)) & "{"
        st += CStr(cat.CanAddSubcategory) & "{"
        st += CStr(cat.HasMaterialQuantities) & "{"
        st += CStr(cat.IsCuttable) & "{"

        ' This sets the category's material to the one named Default before reading it back.
        ' Any failure is swallowed, for example outside a transaction, and the existing
        ' material is reported instead.
        Try
            cat.Material = MYactiveDoc.doc.GetElement(setMatIDbyName("Default"))
        Catch ex As Exception

        End Try


        If cat.Material Is Nothing Then
            st += "NoMaterial{"
        Else
            st += cat.Material.Name & "{"
        End If


        If cat.Parent IsNot Nothing Then
            st += cat.Parent.Name & "{"
        Else
            st += "NoParent{"
        End If


        st += vbCrLf
        Return st
    End Function
    ''' <summary>
    ''' Returns the first matching row index, or -1. checkCol must lie inside the column range.
    ''' </summary>
    Public Shared Function checkArrayForValue(arr(,) As String, val As String, Optional checkCol As Integer = -1, Optional matchAll As Boolean = False, Optional matchCase As Boolean = False) As Integer
        ' checks that an array contains a val. Optional checkCol column is 
        ' checked for the val, otherwise all columns are checked.
        ' matchAll true for an exact match, false to return if the line
        ' simply contains the val.
        ' matchCase true to perform a case sensitive match
        Dim strt, ncks As Integer

        If arr Is Nothing Or String.IsNullOrWhiteSpace(val) Then Return -1

        ' val is lowered once here, so each cell only needs lowering on the case-insensitive
        ' path.
        If Not matchCase Then val = val.ToLower ' convert to lowercase if not matching case

        strt = 0
        ncks = arr.GetUpperBound(1)
        If checkCol <> -1 Then
            strt = checkCol
            ncks = checkCol
        End If

        For i = 0 To arr.GetUpperBound(0)
            For j = strt To ncks
                If matchCase Then
                    If matchAll Then 'exact match
                        If val = arr(i, j) Then
                            Return i
                        End If
                    Else ' contains match
                        ' Cells in the checked columns must not be Nothing on the Contains and
                        ' ToLower paths, or the call throws.
                        If arr(i, j).Contains(val) Then
                            Return i
                        End If
                    End If
                Else 'non-case matching

                    If matchAll Then 'exact match
                        If val = arr(i, j).ToLower Then
                            Return i
                        End If
                    Else ' contains match
                        If arr(i, j).ToLower.Contains(val) Then
                            Return i
                        End If
                    End If
                End If
            Next
        Next

        Return -1 'not found
    End Function
    ''' <summary>
    ''' Keeps the first occurrence of each value in its original order, comparing
    ''' case-sensitively. An empty array gives an empty array, and Nothing gives Nothing.
    ''' </summary>
    Public Shared Function checkForDuplicates(arr() As String) As String()
        ' removes duplicates from an array
        If arr Is Nothing Then Return Nothing

        Dim res As New List(Of String)
        Dim resarr() As String

        For Each item In arr
            ' List.Contains scans the whole list, so the cost grows with the square of the
            ' length.
            If Not res.Contains(item) Then res.Add(item)
        Next

        ReDim resarr(res.Count - 1)
        For i = 0 To res.Count - 1
            resarr(i) = res.Item(i)
        Next

        Return resarr
    End Function
    Public Shared Function checkForDuplicates(arr(,) As String, Optional col As Integer = -1) As String(,)
        ' removes duplicates from an array, keeping the original order

        If arr Is Nothing Then Return Nothing

        Dim res As New SortedList
        Dim val, resarr(,) As String
        Dim curseq As Integer

        For i = 0 To arr.GetUpperBound(0)
            ' In single-column mode a row with a blank key cell never gets its index stored,
            ' so it is left out of the result entirely.
            If col > -1 Then ' only checking single col for duplicate value
                If Not String.IsNullOrWhiteSpace(arr(i, col)) AndAlso Not res.ContainsKey(arr(i, col)) Then res.Add(arr(i, col), i) ' adds item and index. Sorts based on item value.  
            Else ' checking entire row for duplicate value
                val = ""
                For j = 0 To arr.GetUpperBound(1)
                    val += arr(i, j) & ":"
                Next
                If Not res.ContainsKey(val) Then res.Add(val, i) ' adds item and index. Sorts based on item value. 
            End If
        Next

        ' If no row qualifies this gives zero rows, with the same column count as the source.
        ReDim resarr(res.Count - 1, arr.GetUpperBound(1))
        curseq = 0
        For i = 0 To arr.GetUpperBound(0)
            ' The SortedList is ordered by value, not by row, so this second pass walks the
            ' source rows in order and copies only the rows whose index was stored. The first
            ' occurrence is kept and the original row order comes back.
            If res.ContainsValue(i) Then ' repopulate original array based on existing indexes.
                For j = 0 To arr.GetUpperBound(1)
                    resarr(curseq, j) = arr(i, j)
                Next
                curseq += 1
            End If
        Next

        Return resarr
    End Function
    ''' <summary>
    ''' Returns True when the parameter already existed or was created, and False when it is
    ''' missing and create is False.
    ''' </summary>
    Public Shared Function chkCreateNonSharedParameterAndAssociateCatsforge(parName As String, Optional create As Boolean = False, Optional parType As ForgeTypeId = Nothing, Optional asInstance As Boolean = True, Optional localdoc As Document = Nothing, Optional isHidden As Boolean = False, Optional associateToCats As CategorySet = Nothing, Optional catgrp As ForgeTypeId = Nothing) As Boolean

        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc ' default to active doc

        If parType Is Nothing Then parType = SpecTypeId.Length ' default to length
        If catgrp Is Nothing Then catgrp = GroupTypeId.IdentityData ' default to identity data

        ' The "Project Parameters" workset is checked before any change. The second call only
        ' fetches the owner name for the message.
        If getWSIsEditable("Project Parameters", False, localdoc) = False Then

            MsgBox("Project parameters are not editable. Currently owned by " & getWSIsEditable("Project Parameters", True, localdoc))
            Return False

        End If

        ' With delete False this only tests existence and changes nothing.
        If chkDeleteProjParameter(parName, False, localdoc) = False Then ' par does not exist in current doc

            If create Then

                Dim pardef As Definition

                Dim allCats As Categories = localdoc.Settings.Categories
                Dim acatSet As CategorySet = localdoc.Application.Create.NewCategorySet

                ' In a project, Project Information is the default category set used when
                ' associateToCats is not given.
                If Not localdoc.IsFamilyDocument Then acatSet.Insert(allCats(BuiltInCategory.OST_ProjectInformation))
                If localdoc.IsFamilyDocument Then
                    Dim tx = New Transaction(localdoc, "AddPar")
                    Dim wasopen As Boolean = False

                    ' IsModifiable is False when no transaction is open, so a transaction is
                    ' started only then and only that one is committed here. A transaction the
                    ' caller already has open is left for the caller to close.
                    If Not localdoc.IsModifiable Then ' doc is read only
                        tx.Start()
                        wasopen = True
                    End If

                    ' In a family, the parameter is added through FamilyManager, and
                    ' associateToCats plays no part.
                    localdoc.FamilyManager.AddParameter(parName, catgrp, parType, asInstance) ' name, group parameter, type, instance or type
                    If wasopen Then
                        tx.Commit()
                    End If
                    Return True
                Else ' create par associated to proj info
                    Dim tx = New Transaction(localdoc, "AddPar")
                    Dim wasopen As Boolean = False

                    ' The transaction is opened only when none is open, following the same
                    ' rule as the family branch.
                    If Not localdoc.IsModifiable Then ' doc is read only
                        tx.Start()
                        wasopen = True
                    End If

                    Dim epdOptions As New ExternalDefinitionCreationOptions(parName, parType)
                    pardef = New Definitions().Create(epdOptions)
                    ' This branch passes asInstance as the instance flag.
                    If associateToCats IsNot Nothing Then
                        ParameterAssociateToCategoriesForge(pardef, associateToCats, asInstance, localdoc, catgrp)
                    Else
                        ParameterAssociateToCategoriesForge(pardef, acatSet, asInstance, localdoc, catgrp)
                    End If

                    If wasopen Then
                        tx.Commit()
                    End If

                    Return True


                End If


            Else ' not creating, and parameter does not exist
                Return False
            End If

        Else ' Parameter exists in project. So all is well.
            Return True

        End If

    End Function
    ''' <summary>
    ''' Returns True when the parameter exists or was added to Project Information, and False on
    ''' any failure along the way.
    ''' </summary>
    Public Shared Function chkCreateSharedProjectParameterForge(parName As String, Optional create As Boolean = False, Optional pType As ForgeTypeId = Nothing, Optional asInstance As Boolean = True, Optional ishidden As Boolean = False, Optional parGroup As BuiltInParameterGroup = BuiltInParameterGroup.INVALID) As Boolean

        If getWSIsEditable("Shared Parameters", False, Nothing) = False Then

            MsgBox("Shared parameters are not editable. Currently owned by " & getWSIsEditable("Shared Parameters", True, Nothing))
            Return False

        End If

        If chkProjParameter(parName, False) Then ' parameter exists, all is well
            Return True
        End If

        If pType Is Nothing Then pType = SpecTypeId.Length ' default to length

        If create Then

            ' The ZentaDex group is added to the shared parameter file first, because the next
            ' call adds the parameter into that group.
            Dim res As Boolean = ParameterChkAddSharedParamToFileForge(parName, "ZentaDex", True, True, Nothing, False, False, False, "")
            If Not res Then
                MsgBox("Unable to add ZentaDex group to shared parameter file. You must have write access to Shared Parameter file.")
                Return False
            End If

            res = ParameterChkAddSharedParamToFileForge(parName, "ZentaDex", False, True, pType, False, ishidden, False, "")
            If Not res Then
                MsgBox("Unable to add " & parName & " to ZentaDex group in shared parameter file. You must have write access to Shared Parameter file.")
                Return False
            End If

            ' check for workshared doc, check for modifiable
            Dim wassmodifiable As Boolean = MYactiveDoc.doc.IsModifiable

            ' A read-only document is only logged, and the result is False even though the
            ' file entries above were already written.
            If Not MYactiveDoc.doc.IsReadOnly Then
                ' Own transaction only when the document was not already modifiable, matched
                ' by the transStop below.
                If Not wassmodifiable Then transStart("AddPars", False)

                Dim allCats As Categories = MYactiveDoc.doc.Settings.Categories
                Dim catSet As CategorySet = MYactiveDoc.doc.Application.Create.NewCategorySet
                catSet.Insert(allCats(BuiltInCategory.OST_ProjectInformation))

                ParameterAssociateToCategories(ParameterGetSharedDefinition(parName, ""), catSet, asInstance, Nothing, parGroup)

                If Not wassmodifiable Then transStop(False, False, False)

                Return True
            Else
                writelog("Document is ReadOnly. Unable to create parameter. Name:" & parName & ", Instance: " & asInstance & ", Group: " & myGetForgeName(pType, False), "", False, False, False, False, False, False)

                Return False

            End If

        Else ' parameter does not exist
            Return False

        End If

    End Function
    ''' <summary>
    ''' res carries a status text for every outcome. existsInProject is set only when the
    ''' parameter was already there.
    ''' </summary>
    Public Shared Function chkCreateSharedProjectParameterAndAssociateToProjectOrCatsForge(parName As String, Optional create As Boolean = False, Optional parType As ForgeTypeId = Nothing, Optional asInstance As Boolean = True, Optional localdoc As Document = Nothing, Optional isHidden As Boolean = False, Optional useZentadexSharedParFile As Boolean = False, Optional associateToCats As CategorySet = Nothing, Optional ByRef res As String = "", Optional ByRef existsInProject As Boolean = False, Optional parGroup As BuiltInParameterGroup = BuiltInParameterGroup.INVALID, Optional ByRef existsInParsFile As Boolean = False, Optional parDescription As String = "") As Boolean
        '' checks if a parameter exists and is associated to a category or project 
        '' if create = false, just checking existance
        '' if create = true and no association cat is provided and add to project parameters
        '' parName - generally should should be a valid parameter name
        '' asInstance - whether to add as instance or type parameter
        '' localdoc - document where parameter is to be added
        '' ishidden - Is parameter to be hidden?
        '' useZentadexSharedParFile - add to ZentaDex shared parameter file
        '' associateToCats - optional category set to associate parameter with
        '' res returns status
        '' existsInProject returns True if parameters exists in project
        '' parGroup for shared parameters where the group in the shared parameter file is not specified

        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc ' default to active doc

        ' check if project parameters are editable
        If getWSIsEditable("Project Parameters", False, localdoc) = False Then

            MsgBox("Project parameters are not editable. Currently owned by " & getWSIsEditable("Project Parameters", True, localdoc))
            res = "Unable to modify project parameters"
            Return False

        End If

        If parType Is Nothing Then parType = SpecTypeId.Length  ' default to length

        ' Existence is checked in localdoc, as is the workset check above.
        If chkDeleteProjParameter(parName, False, localdoc) = False Then ' par does not exist in current doc

            If create Then

                Dim pardef As Definition

                Dim allCats As Categories = localdoc.Settings.Categories
                Dim acatSet As CategorySet = localdoc.Application.Create.NewCategorySet ' category set to associate to

                If Not localdoc.IsFamilyDocument Then acatSet.Insert(allCats(BuiltInCategory.OST_ProjectInformation))

                ' allow shared parameters in family documents
                If localdoc.IsFamilyDocument Then ' create shared parameters in family files

                    Dim sharedParDisFilename = "ZentaDex"

                    ' The transaction opens before the shared parameter file is chosen, so
                    ' each early return below first calls transStop(True, ...) to close it.
                    transStart("AddPars", False)
                    ' check if the ZentaDex shared parameters file is read only before trying to open for write
                    If useZentadexSharedParFile Then
                        setSharedParameterFileToZentaDex(False, True, False) ' current file, force to ZentaDex shared parameters file
                        setSharedParameterFileToZentaDex(False, False, False) ' reread  file
                    Else ' not using zentadex shared parameters file
                        ' If the parameter is not found in the current shared parameter file,
                        ' the user picks a definition group. A blank pick aborts the whole
                        ' call.
                        If Not ParameterChkAddSharedParamToFileForge(parName, "", False, False, Nothing, False, False, False, "") Then ' add parameters file

                            sharedParDisFilename = selectSharedParameterDefintionGroup("")
                            If String.IsNullOrWhiteSpace(sharedParDisFilename) Then
                                transStop(True, False, False)
                                res = "Aborted at Group selection"
                                Return False
                            End If
                        End If

                    End If

                    ' The group entry must exist before the parameter entry that follows.
                    ParameterChkAddSharedParamToFileForge(parName, sharedParDisFilename, True, True, Nothing, False, False, False, "") ' add parameter name

                    ' The add call returning False is read as "already present in the file".
                    existsInParsFile = Not ParameterChkAddSharedParamToFileForge(parName, sharedParDisFilename, False, True, parType, False, isHidden, False, parDescription)

                    pardef = ParameterGetSharedDefinition(parName, "")
                    ' In a family the parameter is added directly, so associateToCats is not
                    ' used here.
                    localdoc.FamilyManager.AddParameter(pardef, parGroup, asInstance)
                Else 'not a family document

                    Dim sharedParDisFilename = "ZentaDex"

                    transStart("AddPars", False)

                    ' check if the ZentaDex shared parameters file is read only before trying to open for write
                    If useZentadexSharedParFile Then
                        setSharedParameterFileToZentaDex(False, True, False) ' current file, force to ZentaDex shared parameters file
                        setSharedParameterFileToZentaDex(False, False, False) ' reread  file
                    Else ' not using zentadex shared parameters file
                        If Not ParameterChkAddSharedParamToFileForge(parName, "", False, False, Nothing, False, False, False, "") Then ' add parameters file

                            sharedParDisFilename = selectSharedParameterDefintionGroup("")
                            If String.IsNullOrWhiteSpace(sharedParDisFilename) Then
                                transStop(True, False, False)
                                res = "Aborted at Group selection"
                                Return False
                            End If
                        End If

                    End If

                    ParameterChkAddSharedParamToFileForge(parName, sharedParDisFilename, True, True, Nothing, False, False, False, "") ' add parameter name

                    Dim addedToFile As Boolean = False
                    ' Here presence in the file comes from the addedToFile output, not from
                    ' the return value.
                    ParameterChkAddSharedParamToFileForge(parName, sharedParDisFilename, False, True, parType, False, isHidden, addedToFile, parDescription)
                    existsInParsFile = Not addedToFile

                    pardef = ParameterGetSharedDefinition(parName, "") 'this is a shared parmeter, so find it in the shared parameter file
                    If associateToCats IsNot Nothing Then
                        ParameterAssociateToCategories(pardef, associateToCats, asInstance, localdoc, parGroup)
                    Else
                        ParameterAssociateToCategories(pardef, acatSet, asInstance, localdoc, parGroup) ' asinstance=true, so instance parameter else type
                    End If
                End If

                ' Switch back from the ZentaDex shared parameter file.
                If useZentadexSharedParFile Then setSharedParameterFileToZentaDex(True, False, False)
                transStop(False, False, False)
                ' Reaching here means a new parameter was added. existsInProject stays False.
                res = "Parameter " & myWrap(parName, """", False, False) & " added"
                Return True

            Else ' not creating, and parameter does not exist in project
                res = "Parameter does not exist"
                Return False

            End If

        Else

            res = "Parameter " & myWrap(parName, """", False, False) & " Exists"
            existsInProject = True ' parameter does exist
            Return True ' parameter already exists in project
        End If

    End Function
    ''' <summary>
    ''' With delete False, returns True at the first setup whose name matches, and False if none
    ''' does. Names compare exactly and case-sensitively.
    ''' </summary>
    Public Shared Function chkdeletePrintsetup(name As String, Optional localdoc As Document = Nothing, Optional delete As Boolean = False) As Boolean
        Dim deleteRes As Boolean
        Dim returnids As New List(Of String)
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc

        ' Every setup with a matching name is handled, not only the first.
        For Each SetupId In localdoc.GetPrintSettingIds
            If localdoc.GetElement(SetupId).Name.Equals(name) Then ' only retrieve setups that match name specificied.

                If Not delete Then Return True
                Dim tx = New Transaction(localdoc, "Delete " & name)
                Dim wasopen As Boolean = False
                ' A transaction is opened only when none is open, and only that one is
                ' committed. Inside a caller's transaction the delete becomes part of that
                ' transaction.
                If Not localdoc.IsModifiable Then ' doc is read only
                    tx.Start()
                    wasopen = True
                End If

                Try
                    If localdoc.Delete(SetupId).Count = 0 Then ' amount deleted
                        deleteRes = True
                    Else
                        deleteRes = False
                    End If
                Catch ex As Exception
                    deleteRes = True
                End Try

                If wasopen Then
                    tx.Commit()
                End If

            End If
        Next
        Return deleteRes

    End Function
    Public Shared Function chkDeleteProjParameter(parName As String, Optional delete As Boolean = False, Optional localDoc As Document = Nothing) As Boolean
        ' checks whether a project parameter exists

        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        If localDoc.IsFamilyDocument Then
            ' family parameters can be looked up directly by name

            Dim fpar = localDoc.FamilyManager.Parameter(parName)
            If fpar Is Nothing Then Return False

            If delete Then
                localDoc.FamilyManager.RemoveParameter(fpar)
                ' False here means "no longer exists", matching the project branch. Removing a
                ' family parameter needs an open transaction, and this method does not start
                ' one.
                Return False
            End If
            Return True

        End If

        Dim ParPrams As BindingMap = localDoc.ParameterBindings
        Dim parit As DefinitionBindingMapIterator = ParPrams.ForwardIterator

        While parit.MoveNext
            Dim parKey As Definition = parit.Key
            If parKey.Name.Equals(parName) Then
                If delete Then
                    ' The workset check runs only when deleting. Plain existence checks never
                    ' show a message.
                    If getWSIsEditable("Project Parameters", False, localDoc) = False Then
                        MsgBox("Project Parameters are not editable. Currently owned by " & getWSIsEditable("Project Parameters", True, localDoc))
                        Return False
                    Else
                        ParPrams.Remove(parKey) 'parameter exists  so deleting
                        Return False
                    End If
                Else ' not to delete so just reporting
                    Return True
                End If

            End If
        End While
        ' Both "not found" and "found and removed" return False.
        Return False 'lets call non existing as a return for the delete
    End Function
    ''' <summary>
    ''' With a GUID given, nameMatched ends up as the last parameter seen with that name, even
    ''' when its GUID differs.
    ''' </summary>
    Public Shared Function chkFamilyParameterExists(pName As String, Optional famParas As FamilyParameterSet = Nothing, Optional ByRef retPar As FamilyParameter = Nothing, Optional GUID As String = Nothing, Optional ByRef nameMatched As FamilyParameter = Nothing) As Boolean
        ' Searches through the provided family doc, looking for a parameter (family, shared or non-shared) that matches the one provided. 
        ' pName is the paramameter name to be matched
        ' retPar is the matched output par if singleName is provided - it is nothing if not found
        ' GUID is the guidfield of a shared parameter to be matched
        ' nameMatched (optional) will be set to the non guid non matched par, otherwise nothing.
        ' retPar and namematched are the same if no guid is specified

        If famParas Is Nothing Then famParas = MYactiveFam.famDoc.FamilyManager.Parameters

        For Each anFamPar As FamilyParameter In famParas

            If pName = anFamPar.Definition.Name Then ' match
                If String.IsNullOrWhiteSpace(GUID) Then ' not matching guids
                    retPar = anFamPar
                    Return True

                Else ' matching guids
                    nameMatched = anFamPar
                    If anFamPar.IsShared Then ' only shared parameters have guids
                        ' Guid.ToString gives the lowercase hyphenated form, so GUID must be
                        ' passed in that form to match.
                        If anFamPar.GUID.ToString = GUID Then ' match
                            retPar = anFamPar
                            Return True
                        End If
                    End If
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns Nothing for a valid name, otherwise each invalid character once. "a:b?.txt", for
    ''' example, returns ':' and '?'. fname must not be Nothing.
    ''' </summary>
    Public Shared Function chkfileName(fname As String) As String
        Dim invalidCharList() As Char = Path.GetInvalidFileNameChars
        Dim unacceptableCharsInFnm As String = Nothing
        For Each c In invalidCharList
            If fname.Contains(c) Then
                unacceptableCharsInFnm += c
            End If
        Next
        If unacceptableCharsInFnm IsNot Nothing Then
            MsgBox("Invalid character(s) in file name: " & unacceptableCharsInFnm)
        End If
        Return unacceptableCharsInFnm
    End Function
    Public Shared Function chkImports(ByRef doc As Document) As Boolean
        ' Checks for imports (dwg files) within the project.


        Dim collector As FilteredElementCollector = New FilteredElementCollector(doc).OfClass(GetType(ImportInstance))
        Dim instances As IList(Of Element) = collector.ToElements()
        If instances.Count > 0 Then
            Return True
        Else
            Return False
        End If


    End Function
    ''' <summary>
    ''' Names compare exactly and case-sensitively. MatSet must not be Nothing.
    ''' </summary>
    Public Shared Function chkMatExists(MatName As String, MatSet As List(Of Material)) As Boolean
        ' checks if a material name already exists in a material set
        For Each aMat As Material In MatSet
            If aMat.Name = MatName Then Return True
        Next

        Return False

    End Function
    ''' <summary>
    ''' Widens exiMin and exiMax per axis to enclose the chk box, writing back through ByRef.
    ''' The return value is never set. For example, (0,0,0)-(10,10,10) widened by
    ''' (-5,2,0)-(8,12,3) gives (-5,0,0)-(10,12,10).
    ''' </summary>
    Public Shared Function chkMaxMinPts(ByRef exiMin As XYZ, ByRef exiMax As XYZ, chkMin As XYZ, chkMax As XYZ) As Object

        Dim eminX = exiMin.X
        Dim eminY = exiMin.Y
        Dim eminZ = exiMin.Z

        If chkMin.X < exiMin.X Then eminX = chkMin.X
        If chkMin.Y < exiMin.Y Then eminY = chkMin.Y
        If chkMin.Z < exiMin.Z Then eminZ = chkMin.Z
        ' XYZ coordinates are read-only, so a new point replaces the old one.
        exiMin = New XYZ(eminX, eminY, eminZ)

        eminX = exiMax.X
        eminY = exiMax.Y
        eminZ = exiMax.Z
        If chkMax.X > exiMax.X Then eminX = chkMax.X
        If chkMax.Y > exiMax.Y Then eminY = chkMax.Y
        If chkMax.Z > exiMax.Z Then eminZ = chkMax.Z
        exiMax = New XYZ(eminX, eminY, eminZ)
    End Function
    Public Shared Function chkMonitorState(monName As String, Optional doc As Document = Nothing, Optional app As Autodesk.Revit.ApplicationServices.Application = Nothing) As monitorState

        ' checks if the monitor is active for this fac

        If doc Is Nothing Then doc = MYactiveDoc.doc
        If app Is Nothing Then app = MYactiveApp.app

        ' return global parameter is it exists

        Dim elem As Element = GetProjectInfoElem(doc, app)
        ' A project without the parameter reports NotImplemented rather than InActive.
        If chkParExists(elem, monName) Then
            If GetSetParVal(elem, monName, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False) Then
                Return monitorState.Active
            Else
                Return monitorState.InActive
            End If
        Else
            Return monitorState.NotImplemented
        End If

    End Function
    ''' <summary>
    ''' Any exception while looking up the parameter counts as "does not exist".
    ''' </summary>
    Public Shared Function chkParExists(ByRef elem As Element, field As String) As Boolean
        Dim par As Parameter
        Try
            par = myParameter(elem, field)
            If par IsNot Nothing Then Return True
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function


End Class
