' Provides a Revit external command that lists project, global, key-schedule, family and shared
' parameters in a grid dialog and lets the user copy, merge, delete or open them. Execute runs the
' dialog in a loop. A scan button rebuilds the list l1 of projParClass rows from the getter
' functions. An action request returned through formRet is parsed into rows, matched back to l1
' through the Find predicates, and dispatched by command name. Family-level work opens each family
' with EditFamily, changes it inside its own transaction, reloads it into the project and moves
' stored family ids through updateAfterLoad. After each change the shared parameter elements are
' merged in again, conflict flags are recomputed by GUIDprojParClassConflict and dgStuffer refills
' the grid.
Imports System.IO
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.Diagnostics

''' <summary>
''' Manual transaction mode means Revit opens no transaction for the command, so every change below
''' starts and commits its own, either through Transaction objects or through the transStart and
''' transStop helpers.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class parameterRenamer
    Implements Autodesk.Revit.UI.IExternalCommand

    ''' <summary>
    ''' Collects failure rows from loadAndGetSharedFamilyParameters, each ending with the '}' row
    ''' separator; nothing in this class clears it.
    ''' </summary>
    Public Shared errlog As String
    ''' <summary>
    ''' Action request from the dialog. Execute clears it before each ShowDialog. If it is non-empty
    ''' afterwards, it is parsed with '}' between rows and '{' between fields, and the command name
    ''' is taken from the first field of the first row.
    ''' </summary>
    Public Shared formRet As String = ""
    ''' <summary>
    ''' The three Find fields carry the search key for the List.Find predicates at the end of the
    ''' class, because a Find predicate receives only the item. They must be set before every Find
    ''' call and keep their values afterwards.
    ''' </summary>
    Dim FindGuidStr As String
    Dim FindNameStr As String
    Dim FindCatFamStr As String
    ''' <summary>
    ''' Kept from Execute so the OpenFamily action can call OpenAndActivateDocument later in the
    ''' same command.
    ''' </summary>
    Private Shared uiapp As UIApplication

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Rebuilds projParClass rows from the grid by reading cells strictly by position with a
    ''' running index, so inserting or reordering a grid column shifts every later field. Boolean
    ''' cells are assigned straight from Cell.Value. The element count is converted only when its
    ''' text is non-blank, so a blank cell leaves it at zero.
    ''' </summary>
    Private Function dgvAsprojParClass(dg As DataGridView) As List(Of projParClass)
        Dim pplist As New List(Of projParClass)
        For i As Integer = 0 To dg.Rows.Count - 1
            Dim pp As New projParClass
            Dim ci As Integer = 0
            pp.FoundIn = myValue(dg.Rows(i).Cells(ci)) : ci += 1
            pp.Name = myValue(dg.Rows(i).Cells(ci)) : ci += 1
            pp.GUID = myValue(dg.Rows(i).Cells(ci)) : ci += 1
            ' A row counts as shared when its GUID text is non-blank and lacks 'Not'. Placeholders
            ' such as 'Not Shared', 'Not Used' or 'Not Applicable' therefore stay unshared, while
            ' the key-schedule placeholder 'Key' is marked shared.
            If Not String.IsNullOrWhiteSpace(pp.GUID) AndAlso Not pp.GUID.Contains("Not") Then pp.IsShared = True
            pp.isType = dg.Rows(i).Cells(ci).Value : ci += 1
            pp.isVisible = dg.Rows(i).Cells(ci).Value : ci += 1
            pp.isUserModifiable = dg.Rows(i).Cells(ci).Value : ci += 1
            pp.ParameterType = getBuiltInParameterTypeForge(dg.Rows(i).Cells(ci).Value) : ci += 1
            pp.ParameterGroup = getBuiltInParameterGroup(myValue(dg.Rows(i).Cells(ci))) : ci += 1
            pp.Description = myValue(dg.Rows(i).Cells(ci)) : ci += 1
            pp.CatFamStr = myValue(dg.Rows(i).Cells(ci)) : ci += 1
            pp.Value = myValue(dg.Rows(i).Cells(ci)) : ci += 1
            pp.IsDimensionDriven = dg.Rows(i).Cells(ci).Value : ci += 1
            pp.isFormulaDriven = dg.Rows(i).Cells(ci).Value : ci += 1
            pp.Formula = myValue(dg.Rows(i).Cells(ci)) : ci += 1
            Dim o As String = myValue(dg.Rows(i).Cells(ci)) : ci += 1
            If Not String.IsNullOrWhiteSpace(o) Then pp.ElementCount = CLng(o)
            pp.IsReporting = dg.Rows(i).Cells(ci).Value : ci += 1
            pplist.Add(pp)
        Next
        Return pplist
    End Function
    ''' <summary>
    ''' Saves the document under path, overwriting any existing file, then closes it without saving
    ''' again, so the document must not be used after a True result. Because path is ByRef, the
    ''' caller gets back the name with the added extension: a family document saved as 'Door' leaves
    ''' the caller holding 'Door.rfa'. A missing document, a blank path or any exception yields
    ''' False.
    ''' </summary>
    Public Shared Function saveDoc(ByVal doc As Document, ByRef path As String) As Boolean
        Try
            If doc Is Nothing Or String.IsNullOrWhiteSpace(path) Then
                Return False
            End If
            ' The extension test is a case-insensitive Contains, not a check of the ending, so a
            ' name holding '.rfa' anywhere gets nothing appended.
            If doc.IsFamilyDocument And Not path.ToLower.Contains(".rfa") Then
                path += ".rfa"
            End If
            If Not doc.IsFamilyDocument And Not path.ToLower.Contains(".rvt") Then
                path += ".rvt"
            End If
            With doc
                .SaveAs(path, New SaveAsOptions With {.OverwriteExistingFile = True})
                .Close(False)
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns every definition of every group in the application's current shared parameter file,
    ''' flattened into one list. If no file is open, the user is asked to browse for one, and that
    ''' choice becomes the application's shared parameter file. If the picked path does not exist,
    ''' the result is Nothing.
    ''' </summary>
    Public Shared Function getAllSharedParameterDefinitionsFromCurrentSharedParFile() As List(Of Definition)
        Dim sharedParamsFiledef As DefinitionFile = MYactiveFam.famDoc.Application.OpenSharedParameterFile
        If sharedParamsFiledef Is Nothing Then
            Dim fpath As String = Utils.browseForFile("SharedPars.txt", Command.arData, "Select an shared parameters files", True, False, "Text", "txt", False, Nothing)
            If Not File.Exists(fpath) Then
                Return Nothing
            End If
            ' The file name is set first and the file reopened, because OpenSharedParameterFile
            ' reads whatever file name the application currently holds.
            MYactiveFam.famDoc.Application.SharedParametersFilename = fpath
            sharedParamsFiledef = MYactiveFam.famDoc.Application.OpenSharedParameterFile
        End If
        Dim defsGroups As DefinitionGroups = sharedParamsFiledef.Groups
        Dim defs As New List(Of Definition)
        For Each defsGroup As DefinitionGroup In defsGroups
            For Each def As Definition In defsGroup.Definitions
                defs.Add(def)
            Next
        Next
        Return defs
    End Function
    ''' <summary>
    ''' Creates or reuses project parameter nam2 modelled on nam1, then copies onto nam2 each
    ''' element's own nam1 value, or writes newVal to all of those elements when newVal is given.
    ''' Both names are looked up through getProjPars, which compares names case-insensitively. It
    ''' tells the user and returns False when nam1 is missing, the target lookup is ambiguous,
    ''' creation fails, or the definitions differ too much. newPPC receives the target row once
    ''' creation is confirmed.
    ''' </summary>
    Public Shared Function copySharedParameter(nam1 As String, nam2 As String, Optional localdoc As Document = Nothing, Optional ByRef newPPC As projParClass = Nothing, Optional newVal As String = Nothing) As Boolean
        Call setToMyActiveDocIfNothing(localdoc)
        Dim errlogit As String = ""
        Dim pplist As List(Of projParClass) = getProjPars(localdoc, "{", "}", Nothing, "Project", nam1)
        ' Only the first row found for nam1 is used as the source definition.
        If pplist IsNot Nothing And pplist.Count > 0 Then
            Dim pp1 As projParClass = pplist.FirstOrDefault
            pplist = getProjPars(localdoc, "{", "}", Nothing, "Project", nam2)
            ' No target rows means nam2 will be created and exactly one row means it is reused by
            ' the creation call below; a Nothing result or more than one match aborts.
            If pplist Is Nothing Or pplist.Count > 1 Then
                MsgBox("Copying parameter " & nam1 & " to " & nam2 & " failed. 'To' parameter exists." & myRepeat(vbCrLf, 2) & "Consider using 'Import/Export Anything' to transfer values.")
                Return False
            Else
                'first create par
                Dim alreadyExistedinSharedParFile As Boolean = False
                Dim errs As String = ""
                Dim created As Boolean = False
                Dim PG As BuiltInParameterGroup = getBuiltInParameterGroup(pp1.ParameterGroup)

                ' The new parameter takes nam1's data type, type or instance binding, visibility,
                ' categories, group and description. alreadyExistedinSharedParFile and created
                ' come back from the helper and only feed the closing message.
                chkCreateSharedProjectParameterAndAssociateToProjectOrCatsForge(nam2, True, pp1.ParameterType, Not pp1.isType, localdoc, Not pp1.isVisible, False, pp1.Categories, errs, created, PG, alreadyExistedinSharedParFile, pp1.Description)

                pplist = getProjPars(localdoc, "{", "}", Nothing, "Project", nam2)
                ' Re-reading must give exactly one row for nam2; this confirms the binding exists
                ' before any value is written.
                If pplist Is Nothing OrElse pplist.Count <> 1 Then
                    MsgBox("Creation of parameter " & nam2 & " failed.")
                    Return False
                Else
                    newPPC = pplist.First
                    Dim pp2 As projParClass = pplist.FirstOrDefault
                    'Now compare the two, both exist
                    'first, if the original parameter can vary in group, "fix" that now.
                    If pp1.CanVaryinGroups = True Then
                        myChkSetCanVaryinGroups(pp2.Definition, True, True, localdoc)
                        pp2.CanVaryinGroups = True 'Insert this change so we don't have to re-read the parameter list
                    End If

                    ' Severity bands decide what happens. At 30 or above (Type/Instance, Found In)
                    ' the copy is refused, a differing parameter type asks first, 10 to 19
                    ' (Visibility, 11) warns of a significant difference, and 1 to 9 (Minor,
                    ' Sharing) warns of a slight one. For example, a group-only difference gives
                    ' severity 1 and the slight warning, while a categories-only difference gives
                    ' 21 and no message at all.
                    Dim sev As projParDiffSeverity = projParDiffSeverity.None
                    Dim diff As String = compareMyProjectParClass(pp1, pp2, sev)
                    ' These flags test the text of the difference report, so they depend on the
                    ' exact wording in compareMyProjectParClass; 'Applied Categories' contains
                    ' 'Categories'.
                    Dim categoriesdiffer As Boolean = diff.Contains("Categories")
                    Dim paramtypedifferent As Boolean = diff.Contains("Parameter Type")
                    If sev >= projParDiffSeverity.TypeInstance Then
                        MsgBox("Copying " & pp1.Name & " -- " & pp2.Name & myRepeat(vbCrLf, 2) & "The two parameters differ TOO SEVERELY to copy information between the two." & myRepeat(vbCrLf, 2) & diff.Replace("}", vbCrLf))
                        Return False
                    ElseIf paramtypedifferent Then
                        If MsgBox("Copying " & pp1.Name & " -- " & pp2.Name & myRepeat(vbCrLf, 2) & "The two parameter types differ which MAY make it impossible to properly copy values from one to the other. " & myRepeat(vbCrLf, 2) &
                                  pp1.ParameterType.ToString & " -- " & pp2.ParameterType.ToString & myRepeat(vbCrLf, 2) &
                                  "Do you wish to try value copying?", vbYesNo) <> vbYes Then
                            Return False
                        End If
                    End If
                    If categoriesdiffer Then
                        'add the missing categories into the system.
                        Dim c1 As CategorySet = pp1.Categories
                        For Each cat As Category In pp2.Categories
                            If Not c1.Contains(cat) Then c1.Insert(cat)
                        Next
                        ParameterAssociateToCategories(pp2.Definition, c1, Not pp2.isType, Nothing, BuiltInParameterGroup.INVALID)
                    End If

                    If sev >= 10 And sev < 20 Then
                        MsgBox("Copying " & pp1.Name & " -- " & pp2.Name & myRepeat(vbCrLf, 2) &
                               "The two parameters differ SIGNIFICANTLY. Copying of VALUES will be attempted." & myRepeat(vbCrLf, 2) &
                                          diff.Replace("}", vbCrLf))
                    ElseIf sev > projParDiffSeverity.None And sev < 10 Then
                        MsgBox("Copying " & pp1.Name & " -- " & pp2.Name & myRepeat(vbCrLf, 2) &
                               "The two parameters differ SLIGHTLY. Copying of VALUES should be possible." & myRepeat(vbCrLf, 2) &
                                          diff.Replace("}", vbCrLf))
                    End If

                    'get list of items to change the value to new value.
                    Dim ppp As String() = {"UniqueID", pp1.Name}
                    ' Asks for a table of UniqueID and current nam1 value over the elements of
                    ' nam1's categories, with a flag taken from nam1's type or instance binding.
                    ' Column 0 is resolved with GetElement and column 1 is the value to write.
                    ' Nothing means no element carries nam1.
                    Dim vals As String(,) = ImportExportAnything.tableParVals(myAsList(pp1.Categories), False, Not pp1.isType, False, ppp, False, Nothing, False, False, ":", True, Nothing, False, Nothing, Nothing, False, False, False, False)
                    If vals Is Nothing Then
                        MsgBox("No items currently use " & pp1.Name & ". No values to copy.")
                        Return False
                    End If
                    ' A transaction is started only when the document is not already inside one,
                    ' and it is committed only if started here. When an enclosing transaction is
                    ' open, the values join it.
                    Dim tt As New Transaction(localdoc, "Copy Par Values")
                    If Not localdoc.IsModifiable Then
                        tt.Start()
                    End If
                    For i As Integer = 0 To vals.GetUpperBound(0)
                        Dim e1 As Element = localdoc.GetElement(vals(i, 0))
                        If e1 IsNot Nothing Then
                            Dim success As Boolean = False
                            ' An empty newVal copies each element's own nam1 value. A non-empty
                            ' one writes the same text to every element; this is how the dialog's
                            ' update-values option pushes the displayed value.
                            If String.IsNullOrWhiteSpace(newVal) Then
                                GetSetParVal(e1, nam2, vals(i, 1), False, localdoc, False, Nothing, False, -1, success, False, Nothing, False, False)
                            Else
                                GetSetParVal(e1, nam2, newVal, False, localdoc, False, Nothing, False, -1, success, False, Nothing, False, False)
                            End If
                            ' Failures are gathered in errlogit, each ending with the '}'
                            ' separator, and the success message below is still shown.
                            If Not success Then
                                errlogit &= "Failed setting of value to " & vals(i, 1) & "}"
                            End If
                        End If
                    Next
                    If tt.HasStarted Then tt.Commit()
                    Dim origin As String = ""
                    If alreadyExistedinSharedParFile Then
                        origin = "The 'TO' parameter EXISTED in the Shared Parameters File" & vbCrLf
                    Else
                        origin = "The 'TO' parameter WAS CREATED in the Shared Parameters File" & vbCrLf
                    End If
                    If created Then
                        origin &= "The 'TO' parameter EXISTED in the Project" & vbCrLf
                    Else
                        origin &= "The 'TO' parameter WAS CREATED in the Project" & vbCrLf
                    End If
                    MsgBox("Copied: '" & pp1.Name & "' to '" _
                                       & pp2.Name & "'" & myRepeat(vbCrLf, 2) &
                               origin)
                    Return True
                End If
            End If
        Else
            MsgBox("Parameter copy failed. Parameter " & nam1 & " not found.")
            Return False
        End If
    End Function
    ''' <summary>
    ''' Recomputes GUIDConflict on every row by comparing all pairs, so the cost grows with the
    ''' square of the list size. Flags are reset first, so rows that no longer clash are cleared.
    ''' Returns the same list it was given, and Nothing only for a Nothing input. When silent is
    ''' False, the collected messages are shown as a three-column log.
    ''' </summary>
    Public Shared Function GUIDprojParClassConflict(ByRef pp As List(Of projParClass), Optional silent As Boolean = False) As List(Of projParClass)

        If pp Is Nothing Then Return Nothing 'no changes.
        Dim errlogit As String = ""
        For Each pc As projParClass In pp
            pc.GUIDConflict = False
        Next
        'note, The same project parameter can be defined in more than one category,
        'but will always have the same GUID
        ' OR in the same project in two DIFFERENT GUID's (old style and new style)

        For Each p1 As projParClass In pp
            For Each p2 As projParClass In pp
                ' First rule: the same name carried by two real GUIDs, for example a project
                ' parameter and a family parameter both called 'Width' but defined from different
                ' shared parameter files. Placeholder GUIDs containing 'Not' take no part.
                If p1.Name = p2.Name _
                AndAlso p1.GUID <> p2.GUID AndAlso Not (p1.GUID.Contains("Not") Or p2.GUID.Contains("Not")) Then
                    'flag them as conflicting
                    p1.GUIDConflict = True
                    p2.GUIDConflict = True
                    ' A message is written only once per name, but the test is a substring search
                    ' of the whole log. Once 'Width' has been logged, a later conflict for 'Wid'
                    ' is still flagged but not logged.
                    If Not errlogit.Contains(p1.Name) Then errlogit &= "Multiple Shared Parameter Definition GUIDs in use for parameter{" & p1.Name & "}"
                End If
                ' Second rule: one real GUID carried under two different names.
                If p1.GUID IsNot Nothing AndAlso p2.GUID IsNot Nothing _
            AndAlso p1.GUID = p2.GUID AndAlso Not p1.GUID.Contains("Not") _
            AndAlso p1.Name <> p2.Name Then
                    p1.GUIDConflict = True
                    p2.GUIDConflict = True
                    If Not errlogit.Contains(p1.Name) Then errlogit &= "Multiple NAMEs in use for GUID{" & p1.Name & "{" & p2.Name & "}"
                End If
                ' Third rule: key-schedule rows with the same name, since these carry no GUID to
                ' compare.
                If p1.isKey AndAlso p2.isKey AndAlso p1.Name = p2.Name Then
                    p1.GUIDConflict = True
                    p2.GUIDConflict = True
                End If
            Next
        Next
        If Not silent Then
            advancedErrorlogbox(errlogit, "Conflicting Shared Parameters", "OK", "{", "}", "Message{Name{Name", False, Nothing, False, 1, 2, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)
        End If
        Return pp
    End Function

    ''' <summary>
    ''' Builds a '}'-separated list of the properties in which p1 and p2 differ and raises severity
    ''' for the caller, which shows the text with each '}' turned into a line break. severity is not
    ''' reset here, so the caller starts it at None.
    ''' </summary>
    Public Shared Function compareMyProjectParClass(p1 As projParClass, p2 As projParClass, ByRef severity As projParDiffSeverity) As String
        Dim s As String = ""
        ' The checks before Parameter Type run in rising severity, so each overwrite raises
        ' it, and the Parameter Type check only raises it. For example, if
        ' Type/Instance (30) and Parameter Type (20) both differ, severity ends at 30.
        ' Reordering these lines changes what copySharedParameter allows.
        If p1.ParameterGroup <> p2.ParameterGroup Then s &= "Varies by 'Parameter Group'}" : severity = parameterRenamer.projParDiffSeverity.Minor
        If p1.CanVaryinGroups <> p2.CanVaryinGroups Then s &= "Varies by 'Can vary in groups'}" : severity = parameterRenamer.projParDiffSeverity.Minor
        If p1.isFormulaDriven <> p2.isFormulaDriven Then s &= "Varies by Is 'Formula Driven'}" : severity = parameterRenamer.projParDiffSeverity.Minor
        If p1.IsReporting <> p2.IsReporting Then s &= "Varies by 'Is Reporting'}" : severity = parameterRenamer.projParDiffSeverity.Minor
        If p1.IsDimensionDriven <> p2.IsDimensionDriven Then s &= "Varies by 'Is Driven by Dimension'}" : severity = parameterRenamer.projParDiffSeverity.Minor
        If p1.IsShared <> p2.IsShared Then s &= "Varies by 'Is Shared'}" : severity = parameterRenamer.projParDiffSeverity.Sharing
        If p1.isVisible <> p2.isVisible Then s &= "Varies by 'Visibility'}" : severity = parameterRenamer.projParDiffSeverity.Visibility
        If p1.CatFamStr <> p2.CatFamStr Then s &= "Varies by 'Applied Categories'}" : severity = parameterRenamer.projParDiffSeverity.Categories
        If p1.isType <> p2.isType Then s &= "Varies by 'Type/Instance'}" : severity = parameterRenamer.projParDiffSeverity.TypeInstance
        ' A blank FoundIn on p2 never counts as a difference.
        If p1.FoundIn <> p2.FoundIn AndAlso Not String.IsNullOrWhiteSpace(p2.FoundIn) Then s &= "Varies by 'Found In'}" : severity = parameterRenamer.projParDiffSeverity.StoredIn
        If p1.ParameterType <> p2.ParameterType Then s &= "Varies by 'Parameter Type'}" : If severity < parameterRenamer.projParDiffSeverity.ParameterType Then severity = parameterRenamer.projParDiffSeverity.ParameterType
        Return s
    End Function
    ''' <summary>
    ''' Numeric severity bands read by copySharedParameter: 1 to 9 is slight, 10 to 19 significant
    ''' and 30 or above refused. Comparisons use the numbers, so Categories (21) ranks above
    ''' ParameterType (20) even though it is listed first.
    ''' </summary>
    Public Enum projParDiffSeverity
        None = 0
        Minor = 1
        Sharing = 2
        Visibility = 11
        Categories = 21
        ParameterType = 20
        TypeInstance = 30
        StoredIn = 31
        ReadWrite = 32
    End Enum

    ''' <summary>
    ''' Lists every SharedParameterElement of the document as a projParClass row with FoundIn
    ''' 'SharedParameterElement', its GUID, data type and element id. Execute appends these rows
    ''' wherever no equal row is present, so shared definitions that no binding or scanned family
    ''' uses still appear and can be deleted.
    ''' </summary>
    Public Shared Function updatedSharedParElementList(Optional localdoc As Document = Nothing) As List(Of projParClass)
        Call setToMyActiveDocIfNothing(localdoc)
        Dim s As List(Of SharedParameterElement) = getallSharedparameterelements("", localdoc)

        Dim ppp As New List(Of projParClass)
        For Each sp As SharedParameterElement In s
            Dim intDef As InternalDefinition = CType(sp, ParameterElement).GetDefinition
            ppp.Add(New projParClass With {.Name = sp.Name, .GUID = sp.GuidValue.ToString, .FoundIn = "SharedParameterElement", .ParameterType = intDef.GetDataType, .ID = sp.Id})
        Next
        Return ppp
    End Function

    ''' <summary>
    ''' Runs the parameter manager dialog until it is closed with anything but OK. Each pass either
    ''' handles an action request left in formRet and returns to the dialog, or handles a scan
    ''' button and refills the grid. Every exit, including the GoTo endCommand jumps, ends any open
    ''' transaction and clears Command.suspendUpdater and Command.batchMode.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim app As Application = commandData.Application.Application

        uiapp = commandData.Application

        Dim activeDoc As Document = commandData.Application.ActiveUIDocument.Document
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Dim ss As List(Of SharedParameterElement) = getallSharedparameterelements("", Nothing)
        ' SharedPars is the running list of shared parameter elements. It is refreshed after each
        ' change and appended to the grid list, so unused shared definitions stay visible.
        Dim SharedPars As List(Of projParClass) = updatedSharedParElementList(Nothing)

        Dim l1 As List(Of projParClass) = Nothing
        Call GUIDprojParClassConflict(SharedPars, True) 'update to show any SharedParameterElement conflict
        Dim s As String = Nothing
        Command.batchMode = True

        Dim pickedFamilies As List(Of ElementId) = Nothing
        Dim parmanagerform As New paramManagerForm
        ' Column 10 holds the current value and is shown from the start; the global-only columns
        ' from 11 on are switched during project scans.
        parmanagerform.dgview.Columns(10).Visible = True
        While True

            Dim ddd As New dgAddFiltersNew(parmanagerform.dgview, Nothing, False, True, 30, False, Nothing, False)

            ' l1 is rebuilt from the grid only when an earlier step cleared it. Otherwise the
            ' in-memory rows are reused, together with their Definition, Family and element
            ' references.
            If l1 Is Nothing Then l1 = dgvAsprojParClass(parmanagerform.dgview)
            formRet = Nothing
            ' formRet is cleared before the dialog opens so a request from an earlier pass is not
            ' replayed.
            If System.Windows.Forms.DialogResult.OK <> parmanagerform.ShowDialog Then Exit While

            'allow autoupdates
            Command.suspendUpdater = True
            Dim showexistingFamilyparameterEditor As Boolean = True
            'The following are changes to one or more parameters within one or more families
            If formRet IsNot Nothing Then
                Dim errstr As String = ""
                Dim delPars As Boolean = False
                Dim delByAnswer As Boolean = False
                Dim errorEncountered As Boolean = False
                ' Row 0 of md holds the command in its first field. Rows 1 onward are the selected
                ' grid rows shifted by one column: field 1 is Found In, 2 the name, 3 the GUID, 10
                ' the family/category text and 11 the value.
                Dim md As String(,) = stringToArray(formRet, False, "}", "{", -1, -1)
                Dim myids As New List(Of ElementId)
                Dim deletedPars As New List(Of String)
                Dim okaytocontinue As New List(Of String)
                Dim closemyform As String = Nothing
                Dim resetparsonexit As Boolean = False
                Dim firstparname As String

                Dim pplist As New List(Of projParClass)
                ' The first pass resolves every selected row to its projParClass so multi-row
                ' actions such as merging can work on the whole selection at once. A row that
                ' cannot be resolved adds Nothing.
                For i As Integer = 1 To md.GetUpperBound(0)
                    md(i, 1) = md(i, 1).Replace(": Multi Def", "")
                    FindGuidStr = md(i, 3)
                    FindNameStr = md(i, 2)
                    FindCatFamStr = md(i, 10)
                    Dim l As List(Of projParClass) = l1
                    ' Matching first tries an exact name, GUID and family/category match, then a
                    ' looser one. In a project, the family/category text only needs to be
                    ' contained; in the family editor, the row must come from 'This Family'.
                    Dim a As projParClass = l.Find(AddressOf FindNameGuidFam)
                    If a Is Nothing Then
                        If Not activeDoc.IsFamilyDocument Then ' If it exists in the PROJECT can we find it via FILTERING the file?
                            a = l.Find(AddressOf FindNameGuidFamSimple)
                        Else
                            'Separate definitions can have the same GUID and the same NAME.
                            a = l.Find(AddressOf FindNameGuidParinFam)
                        End If
                    End If
                    pplist.Add(a)
                Next
                'pplist is a list of all projParClass par items selected
                For i As Integer = 1 To md.GetUpperBound(0)
                    md(i, 1) = md(i, 1).Replace(": Multi Def", "")
                    FindGuidStr = md(i, 3)
                    FindNameStr = md(i, 2)
                    FindCatFamStr = md(i, 10)
                    Dim pc As projParClass = Nothing
                    ' Rows whose name, GUID and family/category text are all blank are skipped.
                    If Not String.IsNullOrWhiteSpace(FindGuidStr & FindNameStr & FindCatFamStr) Then
                        Dim liststillexists As Boolean = l1 Is Nothing
                        pc = l1.Find(AddressOf FindNameGuidFam)
                        If pc Is Nothing Then ' If it exists in the PROJECT can we find it via FILTERING the file?
                            If Not activeDoc.IsFamilyDocument Then
                                pc = l1.Find(AddressOf FindNameGuidFamSimple)
                                If pc IsNot Nothing Then
                                    GoTo gotit
                                ElseIf md(0, 0) = "DeleteAll" Then
                                    Continue For
                                Else
                                    MsgBox("Unable to find matching parameter item")
                                    ' Leaving through the cleanup restores
                                    ' Command.suspendUpdater and Command.batchMode and closes
                                    ' any open transaction.
                                    GoTo endCommand
                                End If
                            Else
                                'Separate definitions can have the same GUID and the same NAME.
                                pc = l1.Find(AddressOf FindNameGuidParinFam)
                                If pc Is Nothing Then
                                    If md(0, 0) = "DeleteAll" Then
                                        Continue For
                                    Else
                                        MsgBox("Unable to find matching parameter item")
                                        GoTo endCommand
                                    End If
                                End If
                            End If
                        End If
gotit:
                        If pc IsNot Nothing Then
                            ' The row's displayed value is copied onto the matched row so
                            ' CopyParameter can pass it on when values are to be updated.
                            pc.Value = md(i, 11)
                        End If
                        firstparname = pc.Name
                        Select Case md(0, 0)
                            Case "CopyParameter"
                                'build a list of the parameters to choose the new name from
                                Dim errstr1 As String = ""
                                Dim cfparName As String = firstparname
                                ' The choice list holds every project parameter except the source,
                                ' then each definition in the shared parameter file whose name
                                ' does not already appear in the list text, marked 'Parameter
                                ' File'. A '<New Name>' row is put first.
                                Dim cfpars As List(Of projParClass) = getProjPars(Nothing, "{", "}", Nothing, "Project", Nothing)
                                For Each par1 As projParClass In cfpars
                                    If par1.Name <> cfparName Then
                                        errstr1 &= par1.Name & "{" & par1.FoundIn & "{" & par1.isType & "{" & par1.ParameterType.ToString & "{" & par1.IsShared & "{" & par1.isVisible & "}"
                                    End If
                                Next
                                'append the parameter definitions given
                                Dim params As List(Of Definition) = parameterRenamer.getAllSharedParameterDefinitionsFromCurrentSharedParFile()
                                If params IsNot Nothing Then
                                    For Each def As Definition In params
                                        Dim edef As ExternalDefinition = TryCast(def, ExternalDefinition)
                                        Dim visib As Boolean = True
                                        If edef IsNot Nothing Then visib = edef.Visible
                                        If Not errstr1.Contains(def.Name) Then errstr1 &= def.Name & "{Parameter File{{" & myGetForgeName(edef.GetDataType, True) & "{True{" & visib & "}"
                                    Next
                                End If
                                If Not pc.isVisible Then
                                    ' Continue While leaves the row loop and returns to the
                                    ' dialog, so declining here also abandons the rest of the
                                    ' selection.
                                    If MsgBox("The Parameter you are COPYING is NOT VISIBLE. The new Parameter will also not be VISIBLE. Continue?", vbYesNo) <> vbYes Then Continue While
                                End If
                                errstr1 = "<New Name>}" & errstr1
                                Dim a1 As String(,) = stringToArray(errstr1, False, "}", "{", -1, -1)
                                Dim msg As String = "From Parameter: " & pc.Name & " - Is Type: " & pc.isType & " - Par Type: " & pc.ParameterType.ToString & " - Shared: " & pc.IsShared & " - Visible: " & pc.isVisible
                                Dim retval As String = advancedErrorlogbox(a1, msg, "OK", "{", "Name{Found in{Is Type{Parameter Type{Is Shared{Is Visible", True, 1, "}", True, Nothing, False, 0, False, Nothing, True, True, False, Nothing, False, True, False, Nothing, Nothing, Nothing, False, "", Nothing, False)
                                ' A result of '2' means the selector was cancelled, and only this
                                ' row is skipped.
                                If retval = "2" Then GoTo endOfRow
                                Dim newName As String = stringToArray(retval, False, "}", "{", -1, -1)(0, 0)
                                ' Choosing '<New Name>' asks for a free-text name and proposes the
                                ' source name with '-Copy' appended, for example 'Width-Copy'.
                                If newName = "<New Name>" Then
                                    Dim ok As DialogResult = System.Windows.Forms.DialogResult.Abort
                                    newName = getUserInput("New parameter name", "Name", cfparName & "-Copy", ok, False, 0, 10)
                                    If ok <> System.Windows.Forms.DialogResult.OK Then GoTo endOfRow
                                End If
                                Dim newPPC As projParClass = Nothing
                                Dim newVal As String = Nothing
                                If parmanagerform.cbUpdVals.Checked Then newVal = pc.Value
                                ' With the update-values box ticked, the source row's displayed
                                ' value is written to every element instead of each element's own
                                ' value.
                                If Not copySharedParameter(cfparName, newName, Nothing, newPPC, newVal) Then GoTo endOfRow
                                ' The new row is added to l1 at once and the shared parameter
                                ' elements are read again, because creating the parameter can add
                                ' a SharedParameterElement.
                                l1.Add(newPPC)
                                'we now have a newly created parameter. refresh the various lists.
                                Call getallSharedparameterelements("", Nothing)
                                SharedPars = updatedSharedParElementList(Nothing)
                                For Each newSharedPar As projParClass In SharedPars
                                    If Not l1.Contains(newSharedPar, New myCompareProjParClass) Then l1.Add(newSharedPar)
                                Next
                                Call GUIDprojParClassConflict(l1, True) 'update to show any SharedParameterElement conflict

                                dgStuffer(l1, parmanagerform.dgview, True)
                            Case "OpenFamily"
                                ' Any open project transaction is ended first, because EditFamily
                                ' cannot run while the document is modifiable.
                                If activeDoc.IsModifiable Then transStop(True, False, False)
                                ' The family/category text has the form 'FamilyName/CategoryName',
                                ' so the part before the first '/' is the family name:
                                ' 'Door-Single/Doors' looks up 'Door-Single'.
                                Dim fam As Family = getFamilybyName(md(i, 10).Split("/"c).First(), activeDoc)

                                If fam IsNot Nothing AndAlso fam.IsEditable Then 'open this family
                                    Command.batchMode = True
                                    Dim fdoc_shared As Document = activeDoc.EditFamily(fam)
                                    ' The first floor plan found in the family document, or else a
                                    ' sheet, is passed to openView with a UIDocument for that
                                    ' family document.
                                    Dim vp As ViewPlan = getViewByName(Nothing, fdoc_shared, ViewType.FloorPlan, False, False)
                                    Dim av As View = fdoc_shared.ActiveView
                                    If vp IsNot Nothing Then
                                        Dim m As New UIDocument(fdoc_shared)
                                        Dim newview As ViewPlan = TryCast(openView(vp.Id, m, "", False), ViewPlan)
                                    Else
                                        Dim vsh As ViewSheet = getViewByName(Nothing, fdoc_shared, ViewType.DrawingSheet, False, True)
                                        If vsh IsNot Nothing Then
                                            Dim m As New UIDocument(fdoc_shared)
                                            Dim newview As View = CType(openView(vsh.Id, m, "", False), View)
                                        End If
                                    End If

                                    Dim famName As String = fdoc_shared.PathName
                                    ' A family never saved to disk is saved to the temporary
                                    ' folder under its own name. saveDoc appends '.rfa' through
                                    ' its ByRef path and closes the editor copy, so famName ends
                                    ' as the temp folder plus, for example, 'Door-Single.rfa',
                                    ' which the file test below then finds.
                                    If String.IsNullOrWhiteSpace(famName) OrElse Not File.Exists(famName) Then
                                        'save the document so it has a family name
                                        famName = Command.artemp & fam.Name
                                        saveDoc(fdoc_shared, famName)
                                    Else
                                        ' For a family that already has a file, the editor copy is
                                        ' discarded and the file on disk is opened instead. The
                                        ' warning is shown only once per request because the flag
                                        ' is cleared after the first answer.
                                        If showexistingFamilyparameterEditor AndAlso MsgBoxResult.Yes <> MsgBox("Please note the FAMILY being opened, is being opened from its last save to DISK." & myRepeat(vbCrLf, 2) &
                                            "This may / may not match your PROJECT family." & myRepeat(vbCrLf, 2) &
                                            "Continue?", MsgBoxStyle.YesNo) Then
                                            fdoc_shared.Close(False)
                                            GoTo endCommand
                                        End If
                                        showexistingFamilyparameterEditor = False
                                        fdoc_shared.Close(False)
                                    End If
                                    Command.batchMode = False
                                    If Not String.IsNullOrWhiteSpace(famName) Then
                                        If File.Exists(famName) Then
                                            ' A non-empty result names the release in which the
                                            ' file was last saved. The user decides whether to
                                            ' open it anyway, and declining counts as an error so
                                            ' the dialog comes back.
                                            Dim parfilename As String = Utils.chkRevitfileVersionMatches(famName)
                                            If parfilename <> "" Then
                                                If MsgBoxResult.Yes = MsgBox("The family file:" & myRepeat(vbCr, 2) & famName & myRepeat(vbCrLf, 2) & "was last saved in " & parfilename & ". Continue opening?", MsgBoxStyle.YesNo) Then
                                                    Try
                                                        uiapp.OpenAndActivateDocument(famName)
                                                    Catch ex As Exception
                                                        ProcessFiles.errlogString &= "Failed to open: " & famName
                                                        errorEncountered = True
                                                    End Try
                                                Else
                                                    errorEncountered = True
                                                End If
                                            Else
                                                Try
                                                    uiapp.OpenAndActivateDocument(famName)
                                                Catch ex As Exception
                                                    ProcessFiles.errlogString &= "Failed to open: " & famName
                                                    errorEncountered = True
                                                End Try
                                            End If
                                        Else
                                            ' If the path no longer exists, the family is opened
                                            ' from the project again and saved there before it is
                                            ' activated.
                                            fdoc_shared = activeDoc.EditFamily(fam)
                                            If saveDoc(fdoc_shared, famName) Then
                                                Try
                                                    uiapp.OpenAndActivateDocument(famName)
                                                Catch ex As Exception
                                                    ProcessFiles.errlogString &= "Failed to open: " & famName
                                                    errorEncountered = True
                                                End Try
                                            Else
                                                MsgBox("The Family must first be saved to disk -- " & fam.Name)
                                                errorEncountered = True
                                            End If
                                        End If
                                    Else
                                        MsgBox("The Family must first be saved to disk -- " & fam.Name)
                                        errorEncountered = True
                                    End If
                                Else
                                    If fam Is Nothing Then errstr &= "FAILED: Family not found{" & md(i, 10) & "}" Else errstr &= "FAILED: Family is not editable{" & fam.Name & "}"
                                    errorEncountered = True
                                End If

                            Case "Delete"
                                ' One transaction is opened for the row. Most branches close it
                                ' with transStop, and anything left open is closed when the
                                ' command ends.
                                transStart("Delete Par " & firstparname, False)
                                ' The branch is chosen by the row's FoundIn text. Order matters:
                                ' 'TAG SharedParameterElement' also contains
                                ' 'SharedParameterElement', so the tag test must run before the
                                ' plain one.
                                If pc.FoundIn = "This Family" Then
                                    Try
                                        activeDoc.FamilyManager.RemoveParameter(pc.familyParameter)
                                        errstr &= "Parameter deleted{" & firstparname & "}"
                                        l1.Remove(pc)
                                    Catch ex As Exception
                                        errstr &= "FAILED: Parameter deletion for{" & firstparname & "}"
                                    End Try
                                ElseIf pc.FoundIn.Contains("Project") Then
                                    Dim pBind As BindingMap = activeDoc.ParameterBindings
                                    If pc.Definition IsNot Nothing Then
                                        Dim embedded As Boolean = True
                                        Dim result As MsgBoxResult = MsgBoxResult.Yes
                                        ' The flag passed to deleteParameter stays True for a
                                        ' non-shared parameter or a No answer, and becomes False
                                        ' for Yes. Only when it is True is the matching
                                        ' SharedParameterElement row also dropped from SharedPars.
                                        ' Cancel abandons the whole request.
                                        If pc.IsShared Then 'it is a SHARED parameter and can be embedded into families in the project.
                                            result = MsgBox("You are deleting '" & pc.Name & "' a Project Shared Parameter." & myRepeat(vbCrLf, 2) &
                                                        "Is this EMBEDDED in families in your project?" & myRepeat(vbCrLf, 2) &
                                                        "Answer YES to ensure EMBEDDED Parameters remain Visible." & myRepeat(vbCrLf, 2) &
                                                        "Answer NO to COMPLETELY REMOVE the Parameter from your project." & vbCrLf &
                                                        "Note: The YES answer mimics the Revit 'REMOVE PARAMETER' and is SAFER." &
                                                        myRepeat(vbCrLf, 2) & "Refer to the help file for more information", MsgBoxStyle.YesNoCancel)
                                            If result = MsgBoxResult.No Then
                                                'shared parameter elements are deleted as well
                                                embedded = True
                                            ElseIf result = MsgBoxResult.Yes Then
                                                embedded = False
                                            End If
                                        End If
                                        If result = MsgBoxResult.Cancel Then GoTo endCommand
                                        If Not deleteParameter(pc.Definition, embedded) Then
                                            errstr &= "FAILED: Parameter deletion for{" & firstparname & "}"
                                        Else

                                            errstr &= "Parameter deleted{" & firstparname & "}"
                                            l1.Remove(pc)
                                            If embedded Then
                                                'remove the deleted SharedParameterElement from the list
                                                errstr &= "SharedParameterElement Deleted{" & firstparname & "}"
                                                Dim i7 As Integer = -1
                                                ' Only the first SharedParameterElement row with
                                                ' this name is found. It is removed after the loop,
                                                ' since removing it inside a For Each over the same
                                                ' list would throw.
                                                For Each par As projParClass In SharedPars
                                                    If par.Name = pc.Name And par.FoundIn = "SharedParameterElement" Then
                                                        i7 = SharedPars.IndexOf(par)
                                                        Exit For
                                                    End If
                                                Next
                                                If i7 <> -1 Then SharedPars.RemoveAt(i7)
                                            End If
                                        End If
                                    End If
                                    transStop(True, False, False)

                                ElseIf pc.FoundIn.Contains("Global") Then
                                    Try
                                        Dim lll As New List(Of ElementId)
                                        lll.Add(pc.GlobalParameter.Id)
                                        activeDoc.Delete(lll)
                                        errstr &= "Deleted GlobalParameter{" & firstparname & "}"
                                        l1.Remove(pc)
                                    Catch ex As Exception
                                        errstr &= "FAILED: Delete of GlobalParameter{" & firstparname & "}"
                                    End Try
                                    transStop(True, False, False)

                                ElseIf pc.FoundIn.Contains("TAG SharedParameterElement") Then
                                    'We do NOT allow the deletion of a SharedParameterElement in a TAG family
                                    errstr &= "FAILED: Delete of TAG SharedParameterElement{" & firstparname & "}"
                                    transStop(True, False, False)

                                ElseIf pc.FoundIn.Contains("SharedParameterElement") Then
                                    Try
                                        ' Once resetparsonexit comes back True from the question,
                                        ' OrElse skips asking for every later row of this request.
                                        If resetparsonexit OrElse getUserInputYesNo("Delete Parameter", "Are you ABSOLUTELY CERTAIN you want to delete SharedParameterElement: " & myRepeat(vbCrLf, 2) & "'" & firstparname & "' ?" & myRepeat(vbCrLf, 2) &
                                             "Only delete the item if you are certain the parameter is not in use by" & vbCrLf &
                                             "any families or tag families", resetparsonexit) = MsgBoxResult.Yes Then
                                            myGetElement(pc.ID, Nothing)
                                            Dim lll As New List(Of ElementId)
                                            lll.Add(pc.ID)
                                            activeDoc.Delete(lll)
                                            errstr &= "Deleted SharedParameterElement{" & firstparname & "}"
                                            myRemove(SharedPars, pc)
                                            l1.Remove(pc)
                                        End If

                                    Catch ex As Exception
                                        errstr &= "FAILED: Delete of SharedParameterElement{" & firstparname & "}"
                                    End Try
                                    transStop(True, False, False)

                                Else
                                    ' Any other FoundIn is treated as a family parameter. It is
                                    ' removed from that one family, the family is reloaded, and
                                    ' updateAfterLoad moves rows of the reloaded family to its new
                                    ' element id so later rows still find it.
                                    Dim famID As ElementId = pc.FamilyId
                                    Dim delRepIDs As List(Of myOldNewElementIDs)
                                    Dim s1 As String = ""
                                    s1 = deletefamilyparameter(pc, False, Nothing, False, False, deletedPars, delRepIDs) & "}"
                                    errstr &= s1
                                    l1.Remove(pc)
                                    updateAfterLoad(l1, delRepIDs)
                                End If
                                'add recently found shared parameters
                                SharedPars = updatedSharedParElementList(Nothing)
                                For Each newSharedPar As projParClass In SharedPars
                                    If Not l1.Contains(newSharedPar, New myCompareProjParClass) Then l1.Add(newSharedPar)
                                Next
                                Call GUIDprojParClassConflict(l1, True) 'update to show any SharedParameterElement conflict
                                dgStuffer(l1, parmanagerform.dgview, True)
                            Case "DeleteAll" 'deletes the parameter from all families of the categories
                                ' DeleteAll works through families, so project, global and other
                                ' rows without a family are refused.
                                If pc.FoundIn.Contains("Project") OrElse pc.FoundIn.Contains("Global") OrElse pc.Family Is Nothing Then
                                    errstr &= "FAILED: Delete All is only intended for Family parameters}"
                                    Exit Select
                                End If
                                Dim mm As String = pc.Name & pc.Family.FamilyCategory.Name
                                If okaytocontinue.Contains(mm) Then Exit Select
                                Dim famID As ElementId = pc.FamilyId
                                Dim repIDs As List(Of myOldNewElementIDs)
                                ' With allFams True, deletefamilyparameter visits every family of
                                ' the row's categories and records each successful removal in
                                ' deletedPars as 'name{family/category'.
                                errstr &= deletefamilyparameter(pc, True, Nothing, False, False, deletedPars, repIDs) & "}"

                                'remove the deleted parameters from l1 so that they don't re-appear
                                Dim l2 As New SortedList(Of Integer, Integer)
                                For Each s2 As String In deletedPars
                                    Dim s3 As String() = s2.Split("{"c)
                                    For Each l3 As projParClass In l1
                                        If s3(0) = l3.Name AndAlso s3(1) = l3.CatFamStr Then
                                            Dim i2 As Integer = l1.IndexOf(l3)
                                            l2.Add(i2, i2)
                                        End If
                                    Next
                                Next
                                For k As Integer = l2.Keys.Count - 1 To 0 Step -1
                                    l1.RemoveAt(l2.Values(k))
                                Next
                                SharedPars = updatedSharedParElementList(Nothing)
                                For Each newSharedPar As projParClass In SharedPars
                                    If Not l1.Contains(newSharedPar, New myCompareProjParClass) Then l1.Add(newSharedPar)
                                Next
                                Call GUIDprojParClassConflict(l1, True) 'update to show any SharedParameterElement conflict
                                dgStuffer(l1, parmanagerform.dgview, True)
                            Case "Rename"
                                transStart("Rename Par", False)
                                getUserInput("Rename Parameter", "New Name for Parameter", pc.Name, System.Windows.Forms.DialogResult.OK, False, 0, 10)
                                transStop(True, False, False)
                            Case "MergeSelect", "Merge", "MergeAny"
                                ' Merging works on family parameters, so global parameters and
                                ' bare shared parameter elements are refused.
                                If pc.FoundIn.Contains("Global") Then
                                    errstr &= "FAILED: Unable to merge GLOBAL parameters}"
                                    Exit Select
                                End If
                                If pc.FoundIn.Contains("SharedParameterElement") Then
                                    errstr &= "FAILED: Unable to merge SharedParameterElements}"
                                    Exit Select
                                End If
                                If Not pc.isVisible Then
                                    If MsgBox("The Parameter you are MERGING is NOT VISIBLE. The new Parameter will also not be VISIBLE. Continue?", vbYesNo) <> vbYes Then Continue While
                                End If
                                Dim spc As New List(Of projParClass)
                                spc.Add(pc)
                                ' MergeSelect lets the user pick from the families of the
                                ' parameters' categories, MergeAny picks from all editable
                                ' families, and Merge uses every family of the categories without
                                ' asking. pickedFamilies is cleared so the picker is shown.
                                Dim merge As Boolean = md(0, 0).Equals("MergeSelect")
                                Dim pickFams As Boolean = False
                                pickedFamilies = Nothing
                                Dim mergeToAny As Boolean = md(0, 0) = "MergeAny"
                                If mergeToAny Then merge = True
                                ' The whole selection in pplist is merged in one call, not just
                                ' this row. Setting i to the last index afterwards ends the row
                                ' loop once this row is finished.
                                Dim mergeparsResult As String = mergeParstoFamilies(pplist, Nothing, False, merge, parmanagerform.dgview, mergeToAny, parmanagerform.cbIgnore2d.Checked, parmanagerform.cbUpdVals.Checked, parmanagerform.cbUpdPars.Checked, pickedFamilies, pickFams, False)
                                i = md.GetUpperBound(0)
                                ' mergeParstoFamilies returns the ids of the reloaded families in
                                ' pickedFamilies. An empty list means nothing was merged, and the
                                ' dialog comes back.
                                If pickedFamilies Is Nothing OrElse pickedFamilies.Count = 0 Then
                                    MsgBox("No families found matching your criteria.")
                                    Continue While
                                Else
                                    'refresh the project list of parameters so that the parameter is no longer 'listed' as a family parameter in the project
                                    For Each famid1 As ElementId In pickedFamilies
                                        Dim fam As Family = myGetElement(famid1, Nothing)
                                        ' pc is the same variable as the row being processed, so
                                        ' this loop reassigns it.
                                        For Each pc In pplist ' the known selected list of matches with GUIDS
                                            Dim fp As projParClass = Nothing
                                            Dim parGuid As Guid
                                            ' Placeholder GUIDs such as 'Not Shared' fail TryParse
                                            ' and are skipped.
                                            If Not Guid.TryParse(pc.GUID, parGuid) Then Continue For
                                            If pc.isType Then
                                                Dim typePar As Parameter = myGETFamilySymbols(fam).First.Parameter(parGuid)
                                                If typePar Is Nothing Then
                                                    errstr &= "FAILED: Unable to find replaced/new Type Parameter{" & pc.Name & "}"

                                                Else
                                                    fp = parameterAsProjParClass(typePar, fam, True)
                                                    Debug.Print(typePar.Definition.Name)
                                                End If
                                            Else
                                                Dim fi As FamilyInstance = myGetFamilyInstaceofFamily(fam)
                                                'tag families expose their parameters through the tag type
                                                If fi Is Nothing OrElse fam.FamilyCategory.IsTagCategory Then
                                                    Dim tagPar As Parameter = getTagTypebyFamNameandTypeName(CType(fam.FamilyCategoryId.IntegerValue, BuiltInCategory), fam.Name & ":*", activeDoc).Parameter(parGuid)
                                                    If tagPar Is Nothing Then
                                                        errstr &= "FAILED: Unable to find replaced/new Instance Parameter{" & pc.Name & "}"
                                                    Else
                                                        fp = parameterAsProjParClass(tagPar, fam, False)
                                                        Debug.Print(tagPar.Definition.Name)
                                                    End If
                                                Else

                                                    Dim instPar As Parameter = fi.Parameter(parGuid)
                                                    If instPar Is Nothing Then
                                                        errstr &= "FAILED: Unable to find replaced/new Instance Parameter{" & pc.Name & "}"
                                                    Else
                                                        fp = parameterAsProjParClass(instPar, fam, False)
                                                        Debug.Print(instPar.Definition.Name)
                                                    End If
                                                End If
                                            End If
                                            ' The fresh row replaces the last l1 row with the same
                                            ' name and family/category text. Every l1 row of that
                                            ' family/category takes the new Family and FamilyId,
                                            ' since the old ids no longer exist after the reload.
                                            If fp IsNot Nothing Then
                                                Dim ix1 As Integer = 0
                                                Dim ix2 As Integer = -1
                                                For Each plx As projParClass In l1
                                                    If plx.Name = pc.Name And plx.CatFamStr = fp.CatFamStr Then ix2 = ix1
                                                    If plx.CatFamStr = fp.CatFamStr Then
                                                        plx.Family = fp.Family
                                                        plx.FamilyId = fp.FamilyId
                                                    End If
                                                    ix1 += 1
                                                Next
                                                If ix2 > -1 Then l1.RemoveAt(ix2)
                                                l1.Add(fp)
                                            End If
                                        Next
                                    Next
                                End If
                                If pickedFamilies IsNot Nothing Then myids.AddRange(pickedFamilies)
                                errstr &= mergeparsResult
                                For Each pc In pplist
                                    firstparname = pc.Name
                                    ' Project parameters that were merged into families can now be
                                    ' removed from the project. The question is asked once per
                                    ' request and the answer applies to every selected project
                                    ' row; its wording mentions other parameters when more than
                                    ' one row was selected.
                                    If pc.FoundIn = "Project" Or (pc.FoundIn.Contains("Project - Fam")) Then
                                        'do you want to delete the parameter?
                                        If Not delByAnswer Then
                                            Dim qstr As String = "Delete parameter " & firstparname & " from project?" & myRepeat(vbCrLf, 2) &
                                         "WARNING: Failing to do so will create a confusing use of parameters."
                                            If md.GetUpperBound(0) > 1 Then
                                                qstr = "Delete parameter " & firstparname & " and other selected parameters from project?" & myRepeat(vbCrLf, 2) &
                                                    "WARNING: Failing to do so will create a confusing use of parameters."
                                            End If
                                            If MsgBoxResult.Yes = MsgBox(qstr, vbYesNo) Then delPars = True Else delPars = False
                                            delByAnswer = True
                                        End If
                                        If delPars Then
                                            transStart("Delete ProjPar " & firstparname, False)
                                            If Not deleteParameter(firstparname) Then
                                                errstr &= "FAILED: Project Parameter deletion{" & firstparname & "}"
                                            Else
                                                errstr &= "Deleted Project Parameter{" & firstparname & "}"
                                                l1.Remove(pc)
                                            End If
                                            transStop(True, False, False)
                                        End If
                                    End If
                                Next
                                SharedPars = updatedSharedParElementList(Nothing)
                                For Each newSharedPar As projParClass In SharedPars
                                    If Not l1.Contains(newSharedPar, New myCompareProjParClass) Then l1.Add(newSharedPar)
                                Next
                                Call GUIDprojParClassConflict(l1, True) 'update to show any SharedParameterElement conflict
                                dgStuffer(l1, parmanagerform.dgview, True)
                            Case "OpenView"
                                ' Key-schedule rows carry FoundIn 'KeySchedule - ' followed by the
                                ' schedule name, so stripping the prefix gives the name of the
                                ' schedule to open.
                                Dim sch As ViewSchedule = getViewByName(md(i, 1).Replace("KeySchedule - ", ""), Nothing, ViewType.Schedule, False, False)
                                If sch IsNot Nothing Then
                                    openView(sch.Id, Nothing, "", False)
                                End If
                            Case Else

                        End Select

endOfRow:
                        ' Clearing l1 makes the next dialog pass rebuild it from the grid
                        ' contents.
                        If liststillexists Then l1 = Nothing
                    End If
                Next
                If Not String.IsNullOrWhiteSpace(closemyform) Then
                    Dim ProjList1 As List(Of projParClass) = getProjPars(Nothing, "{", "}", Nothing, "Project", closemyform)
                    dgStuffer(ProjList1, parmanagerform.dgview, False)
                End If
                pickedFamilies = Nothing
                Dim colWidths() As String = {"100", "150", "150", "150"}
                advancedErrorlogbox(errstr, "Parameter Manager Result", "OK", "{", "}", "Message{Parameter{Extra Detail", False, Nothing, False, 2, 0, 0, Nothing, False, True, colWidths, True, True, True, "", False, True, Nothing, True, Nothing, False)
                ' An OpenFamily request without errors ends the command and leaves the activated
                ' family document with the user; every other request returns to the dialog.
                If md(0, 0) = "OpenFamily" And Not errorEncountered Then Exit While
                Continue While
            End If
            ' Without an action request, the button that closed the dialog is read from
            ' ActiveControl. Only Find, Scan Family and Scan Category rescan; anything else just
            ' reopens the dialog.
            Dim term As String = parmanagerform.ActiveControl.Name
            If term <> parmanagerform.cmdFind.Name _
                    AndAlso term <> parmanagerform.cmdScanFamily.Name _
                    AndAlso term <> parmanagerform.cmdScanCat.Name Then Continue While
            ' Scan Family works even when neither checkbox is ticked; the other buttons need at
            ' least one.
            If Not parmanagerform.cbProjPar.Checked And Not parmanagerform.cbFamPar.Checked And Not parmanagerform.ActiveControl.Name = parmanagerform.cmdScanFamily.Name Then
                MsgBox("You must scan for at least 'project' or 'family' parameters. Please try again.")
                Continue While
            End If
            l1 = Nothing
            parmanagerform.dgview.Rows.Clear()
            Dim projList As List(Of projParClass)
            Dim famList As List(Of projParClass)
            ' In the editor of a tag family, only the tag's shared parameter elements are listed.
            If activeDoc.IsFamilyDocument AndAlso activeDoc.OwnerFamily.FamilyCategory.IsTagCategory Then
                'we are in the family editor for a *TAG* family
                l1 = updatedSharedParElementList(activeDoc)
                GoTo skipfamily
            End If
            ' Project, global and key-schedule rows are read only for Find with the project box
            ' ticked; the scan buttons read families only.
            If parmanagerform.cbProjPar.Checked And Not parmanagerform.ActiveControl.Equals(parmanagerform.cmdScanFamily) And Not parmanagerform.ActiveControl.Equals(parmanagerform.cmdScanCat) Then
                projList = getProjPars(Nothing, "{", "}", s, "Project", Nothing)
                Dim gList As List(Of projParClass) = getGLobalPars(Nothing, "{", "}", Nothing, "Global")
                Dim ksList As List(Of projParClass) = getKeyPars(Nothing)
                If gList IsNot Nothing Then
                    For Each entry As projParClass In gList
                        projList.Add(entry)
                    Next
                    ' The global-only columns from 11 on are shown whenever a global list comes
                    ' back.
                    For colcount As Integer = 11 To parmanagerform.dgview.ColumnCount - 1
                        parmanagerform.dgview.Columns(colcount).Visible = True
                    Next
                Else
                    For colcount As Integer = 11 To parmanagerform.dgview.ColumnCount - 1
                        parmanagerform.dgview.Columns(colcount).Visible = False
                    Next
                End If
                If ksList IsNot Nothing Then
                    For Each entry As projParClass In ksList
                        projList.Add(entry)
                    Next
                End If
            End If

            If parmanagerform.cbFamPar.Checked Or parmanagerform.ActiveControl.Equals(parmanagerform.cmdScanFamily) Or parmanagerform.ActiveControl.Equals(parmanagerform.cmdScanCat) Then
                ' The family box is forced on during the scan and restored afterwards, so the
                ' user's choice survives the scan buttons.
                Dim famstate As Boolean = parmanagerform.cbFamPar.Checked
                parmanagerform.cbFamPar.Checked = True
                ' Scan Family asks the user to pick one instance or tag and scans its family, Scan
                ' Category scans every family of the picked element's category, and Find scans all
                ' families. View-based families are skipped when the ignore-2D box is ticked.
                If parmanagerform.ActiveControl.Equals(parmanagerform.cmdScanFamily) Then
                    famList = getfamilyPars(Nothing, "{", "}", s, parmanagerform.cbIgnore2d.Checked, True, Nothing, False)
                ElseIf parmanagerform.ActiveControl.Equals(parmanagerform.cmdScanCat) Then
                    famList = getfamilyPars(Nothing, "{", "}", s, parmanagerform.cbIgnore2d.Checked, True, Nothing, True)
                Else
                    famList = getfamilyPars(Nothing, "{", "}", s, parmanagerform.cbIgnore2d.Checked, False, Nothing, False)
                End If
                parmanagerform.cbFamPar.Checked = famstate
            End If

            ' With both boxes ticked, family rows are appended to the project list, and rows that
            ' share a real GUID are marked ': Multi Def'.
            If parmanagerform.cbProjPar.Checked AndAlso Not parmanagerform.ActiveControl.Equals(parmanagerform.cmdScanCat) AndAlso Not parmanagerform.ActiveControl.Equals(parmanagerform.cmdScanFamily) Then
                If parmanagerform.cbFamPar.Checked Then
                    If famList IsNot Nothing Then
                        If projList Is Nothing Then projList = New List(Of projParClass)
                        ' The first pass marks a family row whose GUID is already in the list. The
                        ' second pass marks earlier family rows that only gained a match later.
                        ' For example, take family rows A and B with GUID G and no project row: A
                        ' is added plain, B finds A and is marked, and in the second pass A finds
                        ' the marked B and is marked too. The project row itself is never marked.
                        For Each famitem As projParClass In famList
                            FindGuidStr = famitem.GUID
                            If projList.Find(AddressOf FindGuid) Is Nothing Then
                                projList.Add(famitem)
                            Else
                                famitem.FoundIn &= ": Multi Def"
                                projList.Add(famitem) ' add it back to the list
                            End If
                        Next
                        For Each famitem As projParClass In famList
                            FindGuidStr = famitem.GUID
                            If projList.Find(AddressOf FindGuidMultiDef) IsNot Nothing AndAlso Not famitem.FoundIn.Contains("Multi Def") Then
                                famitem.FoundIn &= ": Multi Def"
                            End If
                        Next
                        l1 = projList
                    End If
                Else
                    l1 = projList
                End If
            Else
                ' The scan buttons, or an unticked project box, show family rows only.
                l1 = famList
            End If
skipfamily:
            If l1 Is Nothing OrElse l1.Count = 0 Then
                MsgBox("No parameters found.")
            Else
                ' Shared parameter elements not already present under myCompareProjParClass are
                ' appended so unused definitions also appear; conflicts are then recomputed before
                ' the grid is filled.
                For Each pc As projParClass In SharedPars
                    If Not l1.Contains(pc, New myCompareProjParClass) Then
                        l1.Add(pc)
                    End If
                Next
                Call GUIDprojParClassConflict(l1, True) 'update to show any SharedParameterElement conflict
                dgStuffer(l1, parmanagerform.dgview, True)
            End If
        End While
endCommand:

        ' Common exit: ends any transaction still open and clears the updater and batch flags set
        ' during the command.
        transStop(True, False, False)
        Command.suspendUpdater = False
        Command.batchMode = False
    End Function
    ''' <summary>
    ''' Compares by integer element id, because two Family objects for the same element need not be
    ''' the same reference.
    ''' </summary>
    Public Function myContainsFam(fl As List(Of Family), fam As Family) As Boolean
        For Each f As Family In fl
            If f.Id.IntegerValue = fam.Id.IntegerValue Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Adds each parameter of ppl to a set of families, optionally converting existing ones,
    ''' updating values or deleting, and reloads every opened family into the active project.
    ''' Returns a log of '{'-separated fields and '}'-ended rows. pickedFamilies comes back holding
    ''' the ids of the reloaded families, which differ from their ids before the reload.
    ''' </summary>
    Public Function mergeParstoFamilies(ppl As List(Of projParClass), Optional localDoc As Document = Nothing, Optional ByVal delete As Boolean = Nothing, Optional selectFams As Boolean = Nothing, Optional dgv As DataGridView = Nothing, Optional allFams As Boolean = False, Optional ByVal ignore2D As Boolean = True, Optional ByVal updatedExiVals As Boolean = False, Optional ByVal changeExiPars As Boolean = False, Optional ByRef pickedFamilies As List(Of ElementId) = Nothing, Optional ByRef replacedPar As Boolean = Nothing, Optional ByVal ignoreTagFamilies As Boolean = False) As String
        'Merges the given parameters into the families of their categories (or into all / picked families).
        'known limitation: can not override a HIDDEN family parameter with a visible one.
        'known limitation: does not allow multiple families open in the editor simultaneously.
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim fpl As List(Of Family) = New List(Of Family) 'list of families to scan
        ' Candidates are the families of each parameter's categories, each added once by id; with
        ' allFams, every family passing includeFamily is used instead. Tag families are left out
        ' when ignoreTagFamilies is set.
        If allFams = False Then
            For Each fparc As projParClass In ppl
                Dim flist As List(Of Family) = getFamiliesOfCategories(fparc.Categories, Nothing)
                For Each fm As Family In flist
                    If Not myContainsFam(fpl, fm) Then
                        If Not ignoreTagFamilies Then
                            fpl.Add(fm)
                        Else
                            If fm.FamilyCategory.IsTagCategory = False Then
                                fpl.Add(fm)
                            End If
                        End If
                    End If
                Next
            Next
        Else 'just add all the families in the project
            Dim fc As New FilteredElementCollector(localDoc)
            Dim fca As New ElementClassFilter(GetType(Family))
            Dim ee As List(Of Element) = fc.WherePasses(fca).Where(Function(el) includeFamily(el, ignore2D)).ToList()
            For Each efam As Family In ee
                If Not ignoreTagFamilies Then
                    fpl.Add(efam)
                Else
                    If efam.FamilyCategory.IsTagCategory = False Then
                        fpl.Add(efam)
                    End If
                End If
            Next
        End If
        If fpl.Count = 0 Then Return "There are no suitable families for parameter merging. Process Aborted."
        'allow the user to pick from a list any family
        If selectFams Then
            If pickedFamilies Is Nothing Then
                Dim stf As String = ""
                For Each fam As Family In fpl
                    If Not fam.IsInPlace Then stf &= fam.Id.ToString & "{" & fam.Name & "{" & fam.FamilyCategory.Name & "}"

                Next
                Dim ss As String = advancedErrorlogbox(stf, "Family Selector - InPlace families Ignored", "Select", "{", "}", "ID{Family{Category", True, "PARAMETER MANAGER", True, 1, 2, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                If ss = "2" Then Return "Aborted"
                Dim mdd As String(,) = stringToArray(ss, False, "}", "{", -1, -1)
                fpl.Clear()
                pickedFamilies = New List(Of ElementId)
                For i As Integer = 0 To mdd.GetUpperBound(0)
                    fpl.Add(myGetElement(New ElementId(CInt(mdd(i, 0))), Nothing))
                    pickedFamilies.Add(New ElementId(CInt(mdd(i, 0))))
                Next
            Else
                'USE the list in pickedfamilies
                fpl.Clear()
                For Each id As ElementId In pickedFamilies
                    Dim fm As Family = myGetElement(id, Nothing)
                    fpl.Add(fm)
                Next
            End If
        End If

        Dim errstr As String = ""
        Dim A1 As String = ""
        Dim newpickedFams As New List(Of ElementId)
        ' The progress bar takes one step per family; Application.DoEvents keeps the form painted
        ' and its abort control responsive during the long family edits.
        Using pb As ProgressForm = Utils.progressBar(fpl.Count, "Merge parameters into Families", True)
            For Each fam As Family In fpl
                pb.label.Text = "Processing " & fam.Name
                pb.pBar.PerformStep()
                System.Windows.Forms.Application.DoEvents()
                If fam.IsEditable Then
                    A1 &= "Processing Family{" & fam.Name & "}"
                    writelog("Processing family: " & fam.Name, "", False, False, False, False, False, False)
                    ' The project transaction must be closed before EditFamily can open the
                    ' family.
                    If localDoc.IsModifiable Then transStop(True, False, False)
                    writelog("About to Open Family: " & fam.Name, "", False, False, False, False, False, False)
                    Dim fDoc_local As Document = Nothing
                    Try
                        fDoc_local = localDoc.EditFamily(fam)
                    Catch ex As Exception
                        writelog("FAILED: Open of family failed" & fam.Name, "", False, False, False, False, False, False)
                        Continue For
                    End Try
                    writelog("Opened Family: " & fam.Name, "", False, False, False, False, False, False)
                    ' One transaction per family document. It is committed at
                    ' commitFamily whatever happened to the parameters.
                    Dim tt As New Transaction(fDoc_local, "Process " & fam.Name)
                    tt.Start()
                    If fam.Name <> "" Then
                        For Each pc1 As projParClass In ppl
                            ' A parameter applies to this family when allFams is set or its
                            ' categories include the family's category.
                            If allFams OrElse pc1.Categories.Contains(fam.FamilyCategory) Then
                                ' The stored Family is fetched again by id, because an earlier
                                ' reload in this loop may have replaced the element and updated
                                ' FamilyId.
                                If pc1.Family IsNot Nothing Then pc1.Family = myGetElement(pc1.FamilyId, Nothing)
                                ' The family the parameter came from is skipped unless values are
                                ' being updated, so it is neither re-added nor overwritten with
                                ' its own values.
                                If pc1.Family IsNot Nothing AndAlso pc1.Family.Id.IntegerValue = fam.Id.IntegerValue AndAlso Not updatedExiVals Then
                                    A1 &= "Source family skipped{" & pc1.Family.Name & "}"
                                    Continue For
                                End If
                                writelog("Parameter being embedded: " & pc1.Name, "", False, False, False, False, False, False)
                                Dim s3 As String = pc1.Name
                                Dim s4 As String = pc1.ParameterGroup
                                Dim s5 As String = pc1.ParameterType.ToString
                                ' The flag passed as the instance argument of the add calls is the
                                ' inverse of isType.
                                Dim isUserModifiable As Boolean = Not pc1.isType
                                Dim b3 As Boolean = pc1.CanVaryinGroups
                                Dim s7 As String = pc1.ParameterType.ToString
                                Dim parReplaced As Boolean = False

                                'first get the current value of the parameter from the first family type
                                Dim fsId As ElementId = fam.GetFamilySymbolIds.First
                                Dim famsymat0 As Element = myGetElement(fsId, Nothing)

                                Dim notusedextra As Boolean = False
                                ' The value of the parameter on the family's first type; it
                                ' becomes the starting value of a newly added non-shared
                                ' parameter.
                                Dim s9 As String = GetSetParVal(famsymat0, pc1.Name, "NotSet", False, Nothing, False, Nothing, False, -1, notusedextra, False, Nothing, False, False)
                                Dim famManPar As FamilyParameter = Nothing
                                Dim famPar As FamilyParameter = Nothing
                                ' When the family lacks the parameter, a non-shared source is
                                ' added as a family parameter and a shared source is added from
                                ' the shared parameter file. When chkFamilyParameterExists reports
                                ' no match but hands back famPar, that parameter is replaced with
                                ' the file's shared definition. If the definition is missing from
                                ' the file, the user may have the grid written into the file
                                ' first.
                                If Not chkFamilyParameterExists(s3, fDoc_local.FamilyManager.Parameters, famManPar, pc1.GUID, famPar) Then
                                    If famPar Is Nothing AndAlso pc1.IsShared = False Then
                                        Dim addresult As Boolean = AddFamilyParameter(s3, s4, pc1.ParameterType, isUserModifiable,
                                                                                s9, fDoc_local, b3)
                                        If Not addresult Then
                                            A1 &= errstr & "FAILED: Unable to add Parameter{" & s3 & "}"
                                        Else
                                            A1 &= errstr & "Added Parameter{" & s3 & "}"
                                        End If
                                    ElseIf famPar Is Nothing AndAlso pc1.IsShared Then
                                        Dim addresult As Boolean = AddSharedParameter(s3, s4, isUserModifiable, fDoc_local, b3)
                                        If Not addresult Then
                                            Dim sharedtest As ExternalDefinition = ProcessFiles.getSharedParameterDefinitionFromCurrentSharedParFile(s3, "")
                                            If sharedtest Is Nothing Then
                                                If MsgBoxResult.Yes = MsgBox("Parameter " & myWrap(s3, """", False, False) & " does not exist in the Shared Parameter file. Create it?", MsgBoxStyle.YesNo) Then
                                                    ' The whole grid is converted to rows and written to
                                                    ' the application's shared parameter file, then the
                                                    ' add is tried once more.
                                                    Dim dgvv As String(,) = paramManagerForm.pardGViewtoStringArray(dgv, True)
                                                    If Not textFileWrite(MYactiveApp.app.SharedParametersFilename, dgvv, True, True, True, True, vbTab, vbCrLf) Then
                                                        A1 &= errstr & "FAILED: Shared Parameter creation{" & s3 & "}"
                                                        GoTo commitFamily
                                                    Else
                                                        A1 &= errstr & "Shared Parameter created in definition file{" & s3 & "}"
                                                        If Not AddSharedParameter(s3, s4, isUserModifiable, fDoc_local, b3) Then
                                                            A1 &= errstr & "FAILED: Unable to add Shared Parameter{" & s3 & "}"
                                                            GoTo commitFamily
                                                        Else
                                                            A1 &= errstr & "Added Shared Parameter{" & s3 & "}"
                                                        End If
                                                    End If
                                                Else
                                                    A1 &= errstr & "FAILED: Shared Parameter not in definition file{" & s3 & "}"
                                                    GoTo commitFamily
                                                End If
                                            Else
                                                A1 &= errstr & "FAILED: Unable to add Shared Parameter definition{" & s3 & "}"
                                                Continue For
                                            End If
                                        Else
                                            A1 &= errstr & "Added Shared Parameter{" & s3 & "}"
                                        End If
                                    ElseIf famPar IsNot Nothing Then
                                        If ProcessFiles.getSharedParameterDefinitionFromCurrentSharedParFile(s3, "") Is Nothing Then
                                            If MsgBoxResult.Yes = MsgBox("Parameter " & myWrap(s3, """", False, False) & " does not exist in the Shared Parameter file. Create it?", MsgBoxStyle.YesNo) Then
                                                Dim dgvv As String(,) = paramManagerForm.pardGViewtoStringArray(dgv, True)
                                                If Not textFileWrite(MYactiveApp.app.SharedParametersFilename, dgvv, True, True, True, True, vbTab, vbCrLf) Then
                                                    A1 &= errstr & "FAILED: Shared Parameter creation{" & s3 & "}"
                                                    GoTo commitFamily
                                                Else
                                                    A1 &= errstr & "Shared Parameter created in definition file{" & s3 & "}"
                                                    If Not AddSharedParameter(s3, s4, isUserModifiable, fDoc_local, b3) Then
                                                        A1 &= errstr & "FAILED: Unable to add Shared Parameter{" & s3 & "}"
                                                        GoTo commitFamily
                                                    Else
                                                        A1 &= errstr & "Added Shared Parameter{" & s3 & "}"
                                                    End If
                                                End If
                                            Else
                                                A1 &= errstr & "FAILED: Shared Parameter not in definition file{" & s3 & "}"
                                                GoTo commitFamily
                                            End If

                                        End If

                                        Call replaceSharedFamilyParWithExternalDefinitionSharedParameter(famPar, fDoc_local, pc1.Name, A1, errstr)
                                        ' replacedPar tells the caller a replacement happened;
                                        ' parReplaced skips the value copy for this parameter
                                        ' in this family only.
                                        replacedPar = True
                                        parReplaced = True 'alter so we don't copy any values.
                                    End If
                                Else 'The family parameter already exists
                                    'if the Type/Instance requirement differs, convert the family parameter.
                                    If changeExiPars And famManPar IsNot Nothing Then
                                        If pc1.isType And famManPar.IsInstance Then
                                            fDoc_local.FamilyManager.MakeType(famManPar)
                                            A1 &= errstr & "Changed Parameter to TYPE{" & s3 & "}"
                                        ElseIf Not pc1.isType And Not famManPar.IsInstance Then
                                            fDoc_local.FamilyManager.MakeInstance(famManPar)
                                            A1 &= errstr & "Changed Parameter to INSTANCE{" & s3 & "}"
                                        End If
                                        If myChkSetCanVaryinGroups(famManPar, True, b3, localDoc) Then
                                            A1 &= errstr & "Changed Parameter 'Can vary across groups' to{" & pc1.CanVaryinGroups & "}"
                                        End If
                                    Else
                                        A1 &= "Parameter already exists{" & s3 & "}"
                                        If Not updatedExiVals Then
                                            Continue For
                                        End If
                                    End If
                                End If
                                ' Values come from the source family, or from this family when the
                                ' row has no family. The row's value overrides every type only
                                ' when updatedExiVals is set; otherwise s10 is emptied and the
                                ' values are copied type by type.
                                Dim s10 As String = pc1.Value
                                If Not parReplaced Then
                                    If Not updatedExiVals Then s10 = ""

                                    If pc1.Family Is Nothing Then
                                        A1 = A1 & copyparvalsFromFamilytoFamily(fam, fDoc_local, s3, s10)
                                    Else
                                        A1 = A1 & copyparvalsFromFamilytoFamily(pc1.Family, fDoc_local, s3, s10)
                                    End If
                                End If

                                'delete the parameter if delete is on.
                                If delete Then
                                    Dim frpp As FamilyParameter = getFamilyParameter(s3, fDoc_local.FamilyManager.Parameters, False)
                                    If frpp IsNot Nothing Then
                                        Dim intDef As InternalDefinition = TryCast(frpp.Definition, InternalDefinition)
                                        If intDef IsNot Nothing Then
                                            Dim bip As BuiltInParameter = intDef.BuiltInParameter
                                            If Not bip.Equals(BuiltInParameter.INVALID) Then
                                                A1 = A1 & errstr & "FAILED: Builtin Parameter cannot be deleted{" & s3 & "}"
                                                Continue For
                                            End If
                                        End If
                                        Try
                                            fDoc_local.FamilyManager.RemoveParameter(frpp)
                                            A1 = A1 & errstr & "Parameter deleted{" & s3 & "}"
                                        Catch ex As Exception
                                            A1 = A1 & errstr & "FAILED Parameter deletion{" & s3 & "{" & ex.Message & "}"
                                        End Try
                                    End If
                                End If

                            End If
                        Next
                    End If
' Every path for a family ends here. The transaction is committed, the family is loaded back into
' MYactiveDoc.doc with overwrite options whatever localDoc was, and the editor copy is closed.
' updateAfterLoad then moves the first row with the old family id to the new id.
commitFamily:
                    tt.Commit()
                    System.Windows.Forms.Application.DoEvents()
                    If fDoc_local IsNot Nothing Then
                        Dim onewas As ElementId = fam.Id
                        writelog("Reloading Family: " & fam.Name, "", False, False, False, False, False, False)
                        Dim newFam As Family = fDoc_local.LoadFamily(MYactiveDoc.doc, New ArFamilyLoadOptionsOverwritePars)
                        writelog("Family Reloaded", "", False, False, False, False, False, False)
                        fDoc_local.Close(False)
                        If newFam IsNot Nothing Then
                            newpickedFams.Add(newFam.Id)
                            Call updateAfterLoad(onewas, newFam.Id, ppl)
                        End If
                        System.Windows.Forms.Application.DoEvents()
                        ' Utils.Abort, set from the progress form, stops the loop after the
                        ' current family; it is reset before returning.
                        If Utils.Abort Then GoTo timetoabandenship
                    End If
                Else
                    A1 &= "FAILED: Family not editable{" & fam.Name & "}"
                End If
            Next
        End Using
timetoabandenship:
        ' The log is also written to the log file with '}' turned into line breaks and '{' into
        ' commas.
        writelog(A1.Replace("}", vbCrLf).Replace("{", ","), "", False, False, False, False, False, False)

        'select all loaded families when we exit.
        pickedFamilies = newpickedFams
        Utils.Abort = False
        Return A1
    End Function
    ''' <summary>
    ''' Points the first row whose FamilyId equals oldid at the reloaded family and returns True.
    ''' Later rows with the same old id keep it.
    ''' </summary>
    Private Function updateAfterLoad(ByVal oldid As ElementId, ByVal newid As ElementId, ByRef ppl As List(Of projParClass)) As Boolean
        If ppl Is Nothing Then Return False
        For Each pc As projParClass In ppl
            If pc.FamilyId = oldid Then
                pc.FamilyId = newid
                pc.Family = myGetElement(newid, Nothing)
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Applies every old-to-new id pair to all matching rows and returns True if any row changed.
    ''' </summary>
    Private Function updateAfterLoad(ByRef ppl As List(Of projParClass), repIDs As List(Of myOldNewElementIDs)) As Boolean
        If ppl Is Nothing Then Return False
        Dim element As Boolean = False
        For Each repid As myOldNewElementIDs In repIDs
            For Each pc As projParClass In ppl
                If pc.FamilyId = repid.OldID Then
                    pc.FamilyId = repid.NewID
                    pc.Family = myGetElement(pc.FamilyId, Nothing)
                    element = True
                End If
            Next
        Next
        Return element
    End Function
    ''' <summary>
    ''' Removes the parameter named by pp from its own family, or from every family of its
    ''' categories when allFams is set, and reloads each changed family into the active project.
    ''' Each removal is recorded in deletedPars as 'name{family/category' and each reload in
    ''' updatedIds as an old/new id pair. If getFamiliesOfCategories gives Nothing, an empty log is
    ''' returned at once.
    ''' </summary>
    Public Function deletefamilyparameter(ByRef pp As projParClass, ByVal allFams As Boolean, Optional localDoc As Document = Nothing, Optional ByVal delete As Boolean = Nothing, Optional selectFams As Boolean = Nothing, Optional ByRef deletedPars As List(Of String) = Nothing, Optional ByRef updatedIds As List(Of myOldNewElementIDs) = Nothing) As String
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        Dim fpl As List(Of Family) = New List(Of Family) 'list of families to scan
        If allFams = False Then
            fpl.Add(pp.Family)
        Else
            Dim flist As List(Of Family) = getFamiliesOfCategories(pp.Categories, Nothing)
            If flist Is Nothing Then Return ""
            For Each fm As Family In flist
                fpl.Add(fm)
            Next
        End If
        If updatedIds Is Nothing Then updatedIds = New List(Of myOldNewElementIDs)
        'allow the user to pick from a list any family
        If selectFams Then
            Dim stf As String = ""
            For Each fam As Family In fpl
                stf &= fam.Id.ToString & "{" & fam.Name & "{" & fam.FamilyCategory.Name & "}"
            Next
            Dim ss As String = advancedErrorlogbox(stf, "Family Selector", "Select", "{", "}", "ID{Family{Category", True, "PARAMETER MANAGER", True, 1, 2, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
            If ss = "2" Then Return "Aborted"
            Dim mdd As String(,) = stringToArray(ss, False, "}", "{", -1, -1)
            fpl.Clear()
            For i As Integer = 0 To mdd.GetUpperBound(0)
                fpl.Add(myGetElement(New ElementId(CInt(mdd(i, 0))), Nothing))
            Next
        End If

        Dim errstr As String = ""
        Dim A1 As String = ""
        If deletedPars Is Nothing Then deletedPars = New List(Of String)

        ' Families that are no longer valid, for example because an earlier reload replaced them,
        ' are passed over without a log entry.
        Using pb As ProgressForm = Utils.progressBar(fpl.Count, "Delete parameter from Families", True)
            For Each fam As Family In fpl
                If fam.IsValidObject Then
                    pb.label.Text = "Deletion Processing " & fam.Name
                    pb.pBar.PerformStep()
                    System.Windows.Forms.Application.DoEvents()
                    If fam.IsEditable Then
                        A1 &= "Deletion Processing{" & fam.Name & "}"
                        If localDoc.IsModifiable Then transStop(True, False, False)
                        Dim fDoc_local As Document = localDoc.EditFamily(fam)
                        Dim tt As New Transaction(fDoc_local, "Process " & fam.Name)
                        tt.Start()
                        Dim successfulparameterdeletion As Boolean = False
                        ' A family is touched only if its category is in pp.Categories, and
                        ' this holds when allFams is False as well. A row without categories
                        ' touches only its own family.
                        If fam.Name <> "" AndAlso If(pp.Categories Is Nothing, Not allFams, pp.Categories.Contains(fam.FamilyCategory)) Then
                            Dim ppuName As String = pp.Name
                            Dim frpp As FamilyParameter = getFamilyParameter(ppuName, fDoc_local.FamilyManager.Parameters, False)
                            If frpp IsNot Nothing Then
                                Dim intDef As InternalDefinition = TryCast(frpp.Definition, InternalDefinition)
                                If intDef IsNot Nothing Then
                                    ' Built-in parameters cannot be removed, so the family is left
                                    ' unchanged and its transaction rolled back.
                                    If Not intDef.BuiltInParameter.Equals(BuiltInParameter.INVALID) Then
                                        A1 = A1 & errstr & "FAILED: Builtin Parameter cannot be deleted{" & ppuName & "}"
                                        GoTo finishFamily
                                    End If
                                End If
                                Try
                                    Dim delpar As String = ppuName & "{" & fam.Name & "/" & fam.FamilyCategory.Name
                                    fDoc_local.FamilyManager.RemoveParameter(frpp)
                                    deletedPars.Add(delpar)
                                    successfulparameterdeletion = True
                                    A1 = A1 & errstr & "Parameter deleted{" & ppuName & "}"
                                Catch ex As Exception
                                    A1 = A1 & errstr & "FAILED: Parameter deletion{" & ppuName & "{" & ex.Message & "}"
                                End Try
                            End If
                        End If
finishFamily:
                        ' The family transaction is committed only after a successful removal and
                        ' rolled back otherwise. Only committed families are reloaded, so families
                        ' that were not changed keep their element ids.
                        If successfulparameterdeletion Then
                            tt.Commit()
                        Else
                            tt.RollBack()
                        End If

                        If fDoc_local IsNot Nothing Then
                            Dim onewas As ElementId = fam.Id
                            Dim newfam As Family = Nothing
                            If successfulparameterdeletion Then
                                newfam = fDoc_local.LoadFamily(MYactiveDoc.doc, New ArFamilyLoadOptionsOverwritePars)
                            End If
                            fDoc_local.Close(False)

                            If newfam IsNot Nothing Then
                                updatedIds.Add(New myOldNewElementIDs With {.OldID = onewas, .NewID = newfam.Id})
                            End If
                        End If
                    Else
                        A1 &= "FAILED: Family not editable{" & fam.Name & "}"
                    End If
                End If
            Next
        End Using
        Return A1
    End Function


    ''' <summary>
    ''' Copies the values of one parameter from the loaded family fam into the matching family types
    ''' of the open family document, or writes newDefVal to every type when it is non-blank. Values
    ''' are first gathered into a list keyed by type name; then each type of the document is made
    ''' current and its value set. Returns a log, or Nothing when the document is not a family
    ''' document.
    ''' </summary>
    Private Function copyparvalsFromFamilytoFamily(ByVal fam As Family, ByVal fdoc_local As Document, ByVal famParName As String,
                                                   Optional ByVal newDefVal As String = Nothing) As String
        If fdoc_local.IsFamilyDocument Then
            Dim fmgr As FamilyManager = fdoc_local.FamilyManager
            Dim errs As String = ""
            Dim par As FamilyParameter = fmgr.Parameter(famParName)
            ' An exact name lookup comes first, then a case-insensitive scan, so 'width' finds
            ' 'Width'.
            If par Is Nothing Then
                'in case the parameter is not an exact match for name, compare lowercase.
                For Each par1 As FamilyParameter In fmgr.Parameters
                    If LCase(par1.Definition.Name) = LCase(famParName) Then
                        par = par1 : Exit For
                    End If
                Next
            End If
            If par Is Nothing Then 'No such parameter. SO the parameter is skipped
                errs &= ProcessFiles.errFiller & "Parameter{" & famParName & "{Not part of this family.}"
                Return errs
            Else
                Dim typesEInfo As New SortedList(Of String, String)
                ' Type parameters take one value per family type. Instance parameters take, for
                ' each type, the first placed instance with a non-blank value, so a type with no
                ' placed instance gets no entry.
                If Not par.IsInstance Then 'We find the type parameter list
                    For Each ii As ElementId In myGETFamilySymbolIds(fam)
                        Dim fs As FamilySymbol = myGetElement(ii, Nothing)
                        Dim ans As String = GetSetParVal(fs, famParName, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        typesEInfo.Add(fs.Name, ans)
                    Next
                Else
                    'we need to find and parse at least one instance
                    For Each fsid As ElementId In myGETFamilySymbolIds(fam)
                        Dim fs As FamilySymbol = myGetElement(fsid, Nothing)
                        Dim fis As List(Of FamilyInstance) = getFamilyInstancesOfFamilyType(fs, Nothing)
                        For Each ele As FamilyInstance In fis
                            Dim ans As String = GetSetParVal(ele, famParName, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                            If Not String.IsNullOrWhiteSpace(ans) Then
                                typesEInfo.Add(fs.Name, ans)
                                Exit For 'get the next type family
                            End If
                        Next
                    Next
                End If

                Dim paramval As String
                Dim familyTypeSetIterator As FamilyTypeSetIterator = fmgr.Types.ForwardIterator()
                familyTypeSetIterator.Reset()
                Try
                    Do While familyTypeSetIterator.MoveNext()
                        Dim fmType As FamilyType = CType(familyTypeSetIterator.Current, FamilyType)
                        Dim tempval As String = ""
                        ' A type with a blank name takes the first gathered value, else newDefVal,
                        ' else is skipped. A named type takes its own gathered value or an empty
                        ' string.
                        If String.IsNullOrWhiteSpace(fmType.Name) Then
                            If typesEInfo.Count > 0 Then
                                tempval = typesEInfo.Values.ElementAt(0)
                            ElseIf Not String.IsNullOrWhiteSpace(newDefVal) Then
                                tempval = newDefVal
                            Else
                                Continue Do
                            End If
                        ElseIf typesEInfo.IndexOfKey(fmType.Name) > -1 Then
                            tempval = typesEInfo(fmType.Name)
                        Else
                            tempval = ""
                        End If
                        ' FamilyManager.Set and SetFormula act on the current type, so the type is
                        ' made current before any value is written.
                        fmgr.CurrentType = fmType
                        If tempval Is Nothing Then tempval = ""

                        If Not String.IsNullOrWhiteSpace(newDefVal) Then
                            tempval = newDefVal
                        End If
                        errs &= ProcessFiles.errFiller & "Processing Family Type{" & fmType.Name & "}-Parameter{" & famParName & "{Value{" & tempval & "}"

                        ' A value starting with 'formula' sets a formula from its ninth character
                        ' on: 'formula:a+b' sets the formula 'a+b'.
                        If tempval.ToLower.IndexOf("formula") = 0 Then 'This parameter is defined via its formula value.
                            Dim famParFormula As FamilyParameter = fmgr.Parameter(famParName)
                            Dim sstr As String = Mid(tempval, 9)
                            If Not famParFormula Is Nothing Then
                                Try
                                    fmgr.SetFormula(famParFormula, sstr)
                                Catch ex As Exception
                                    errs &= ProcessFiles.errFiller & "FAILED: setting parameter{" & famParName & "{to formula{" & sstr & "{" & ex.Message & "}"
                                End Try
                            Else
                                errs &= ProcessFiles.errFiller & "FAILED: setting parameter{" & famParName & "{Does not exist.}"
                            End If
                        Else
                            Select Case par.StorageType
                                Case StorageType.String
                                    If fmType.HasValue(par) Then paramval = fmType.AsString(par) Else paramval = "null"
                                    ' 'NotSet', the default passed to GetSetParVal when reading,
                                    ' leaves the type unchanged.
                                    If tempval = "NotSet" Then Continue Do
                                    Try
                                        fmgr.Set(par, tempval)
                                    Catch ex As Exception
                                        errs &= ProcessFiles.errFiller & "FAILED: setting string parameter{" & famParName & "{Invalid value: " & tempval & "}"
                                    End Try
                                Case StorageType.Double
                                    If fmType.HasValue(par) Then paramval = CStr(fmType.AsDouble(par).Value) Else paramval = "null"
                                    ' A double is written only for non-blank text other than
                                    ' 'NotSet'; setFamPartoDoubleVal does the conversion.
                                    If tempval <> "NotSet" And Not String.IsNullOrWhiteSpace(tempval) Then
                                        setFamPartoDoubleVal(fmgr, par, tempval)
                                    End If
                                Case StorageType.Integer
                                    If fmType.HasValue(par) Then
                                        If par.Definition.GetDataType = SpecTypeId.Boolean.YesNo Then
                                            Dim modifierpar As Integer? = fmType.AsInteger(par)
                                            Dim value As Boolean? = (modifierpar = 0)
                                            If value Then paramval = "No" Else paramval = "Yes"
                                        Else
                                            Dim modifierpar As Integer? = fmType.AsInteger(par)
                                            Dim value As String = modifierpar.ToString
                                            paramval = value
                                        End If
                                    Else
                                        paramval = "null"
                                    End If
                                    If Not String.IsNullOrWhiteSpace(tempval) AndAlso tempval <> "NotSet" Then
                                        ' Yes/no text is mapped before conversion,
                                        ' case-insensitively: 'Yes' and 'True' become 1, 'No' and
                                        ' 'False' become 0. Any other text must convert with CInt.
                                        If LCase(tempval) = "false" Then tempval = 0
                                        If LCase(tempval) = "true" Then tempval = 1
                                        If LCase(tempval) = "no" Then tempval = 0
                                        If LCase(tempval) = "yes" Then tempval = 1
                                        fmgr.Set(par, CInt(tempval))
                                    End If
                                Case StorageType.ElementId
                                    Dim elemid As ElementId = fmType.AsElementId(par)
                                    ' A negative id means no element is referenced, and the type
                                    ' is skipped.
                                    If elemid.IntegerValue < 0 Then Continue Do
                                    Dim name As String
                                    Try
                                        name = fdoc_local.GetElement(elemid).Name
                                    Catch ex As Exception
                                        Utils.writelog(ex.Message & ex.StackTrace, "", False, False, False, False, False, False)
                                    End Try
                                    ' For an element-id parameter the value is an element name. An
                                    ' element of the same class as the current one with that name
                                    ' is looked up in the family document, and its id is set.
                                    If tempval <> "NotSet" And Not par.IsReadOnly And name <> tempval Then
                                        fdoc_local.GetElement(elemid)
                                        Dim idofsetelement As ElementId = getsetElementIdbyTypeandName(fdoc_local.GetElement(elemid).GetType.Name, tempval, fdoc_local, True)
                                        Try
                                            fmgr.Set(par, idofsetelement)
                                            name = fdoc_local.GetElement(elemid).Name
                                        Catch ex As Exception

                                        End Try

                                    End If
                                Case Else
                                    paramval = "Unexposed parameter"
                            End Select
                        End If
                    Loop
                Catch ex As Exception
                    errs &= ex.Message & ex.StackTrace & vbCrLf
                    Return errs
                End Try

                Return errs
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds a non-shared family parameter in the group named by BuiltInGroup, where 'Automatic'
    ''' derives the group from the data type. It applies 'Can vary across groups' and, for a
    ''' non-blank value, writes that value to every family type. On an exception the value write is
    ''' still tried, and the result tells whether AddParameter itself succeeded, so a failure after
    ''' the add still returns True.
    ''' </summary>
    Private Function AddFamilyParameter(ByVal parName As String, ByVal BuiltInGroup As String,
                                 ByVal parType As ForgeTypeId, ByVal asInstance As Boolean,
                                 ByVal value As String, ByVal fdoc_shared As Document, ByVal parCanVaryinGroups As Boolean) As Boolean
        Dim fmgr As FamilyManager = fdoc_shared.FamilyManager
        Dim added As Boolean = False

        Try

            ProcessFiles.errlogString = ProcessFiles.errlogString & ProcessFiles.errFiller & "Adding parameter{" & parName & "{to{" & fdoc_shared.PathName & "}"
            Dim defType As ForgeTypeId = parType
            Dim bg As BuiltInParameterGroup
            If BuiltInGroup = "Automatic" Then
                bg = ProcessFiles.getAutoBuiltInParameterGroup(defType, "")
            Else
                bg = getBuiltInParameterGroup(BuiltInGroup)
            End If
            ' The group enum is converted to its group type id because this AddParameter overload
            ' takes ForgeTypeId arguments.
            Dim pgtypeid As ForgeTypeId = ParameterUtils.GetParameterGroupTypeId(bg)
            Dim fp As FamilyParameter = Nothing
            fp = fmgr.AddParameter(parName, pgtypeid, defType, asInstance)
            added = True
            myChkSetCanVaryinGroups(fp, True, parCanVaryinGroups, fdoc_shared)
            If Not String.IsNullOrWhiteSpace(value) Then
                ProcessFiles.getSetParValForAllTypes(fdoc_shared, fmgr.Parameters, parName, value, "")
            End If
        Catch ex As Exception
            ProcessFiles.errlogString = ProcessFiles.errlogString & ProcessFiles.errFiller & "Error: " & ex.Message & ex.StackTrace & vbCrLf
            If Not String.IsNullOrWhiteSpace(value) Then
                ProcessFiles.getSetParValForAllTypes(fdoc_shared, fmgr.Parameters, parName, value, "")
            End If
            Return added
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Adds the shared parameter definition whose name matches parName, ignoring case, from the
    ''' shared parameter file to the family document, unless a family parameter of that name already
    ''' exists. Returns False when the name is not in the file or both add attempts fail, and True
    ''' otherwise, including when the parameter was already present.
    ''' </summary>
    Private Function AddSharedParameter(Optional ByVal parName As String = "All", Optional ByVal BuiltInGroup As String = Nothing,
                           Optional ByVal asInstance As Boolean = True,
                           Optional localDoc As Document = Nothing, Optional canVaryinGroups As Boolean = Nothing) As Boolean
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If ProcessFiles.getSharedParameterDefinitionFromCurrentSharedParFile(parName, "") Is Nothing Then Return False
        Dim t1 As New Transaction(localDoc, "Add Shared Parameter " & parName)
        Dim t1Started As Boolean = False
        If Not localDoc.IsModifiable Then
            t1.Start() : t1Started = True
        End If
        For Each grp As DefinitionGroup In getSharedParsFile(Nothing, False).Groups
            For Each def As ExternalDefinition In grp.Definitions
                If parName = "All" OrElse parName.ToLower() = def.Name.ToLower() Then
                    Dim ferManager As FamilyManager = localDoc.FamilyManager
                    If ferManager.Parameter(def.Name) Is Nothing Then
                        Dim bg As BuiltInParameterGroup = BuiltInParameterGroup.INVALID
                        Try
                            ' An explicit group name is resolved. If it matches neither the enum
                            ' name nor its label, the user is told, unless the name is '-1'; the
                            ' resolved group is used either way.
                            If BuiltInGroup IsNot Nothing And BuiltInGroup.Length > 0 And BuiltInGroup <> "Automatic" Then
                                bg = getBuiltInParameterGroup(BuiltInGroup.ToUpper)
                                If bg.ToString.ToUpper <> BuiltInGroup.ToUpper And LabelUtils.GetLabelFor(bg).ToUpper <> BuiltInGroup.ToUpper Then
                                    If BuiltInGroup <> "-1" Then
                                        MsgBox("FAILED: No such parameter group " & BuiltInGroup.ToUpper)
                                    End If
                                End If
                            Else
                                ' Without an explicit group, the group is chosen from the
                                ' definition's data type and then from substrings of its name.
                                ' Each test overwrites the last, so a name containing both
                                ' 'Finish' and 'Type' ends with the value of the 'Type' test.
                                ' Definitions that match no test keep INVALID.
                                If def.GetDataType = SpecTypeId.Length Then bg = CType(-5000101, BuiltInParameterGroup)
                                If def.GetDataType = SpecTypeId.String.Text Then bg = CType(-5000123, BuiltInParameterGroup)
                                If def.GetDataType = SpecTypeId.Reference.Material Then bg = CType(-5000105, BuiltInParameterGroup)
                                If def.GetDataType = SpecTypeId.Int.Integer Then bg = CType(-5000173, BuiltInParameterGroup)
                                If def.GetDataType = SpecTypeId.Wattage Then bg = CType(-5000124, BuiltInParameterGroup)
                                If def.Name.Contains("Finish") Then bg = CType(-5000105, BuiltInParameterGroup)
                                If def.Name.Contains("OperationalSpace") Then bg = CType(-5000119, BuiltInParameterGroup)
                                If def.Name.Contains("SafetyZone") Then bg = CType(-5000119, BuiltInParameterGroup)
                                If def.Name.Contains("WallOrSafety") Then bg = CType(-5000119, BuiltInParameterGroup)
                                If def.Name.Contains("SalvageOrReuse") Then bg = CType(-5000157, BuiltInParameterGroup)
                                If def.Name.Contains("Voltage") Then bg = CType(-5000124, BuiltInParameterGroup)
                                If def.Name.Contains("NumberOfLamps") Then bg = CType(-5000124, BuiltInParameterGroup)
                                If def.Name.Contains("AccousticRating") Then bg = CType(-5000161, BuiltInParameterGroup)
                                If def.Name.Contains("FireRating") Then bg = CType(-5000148, BuiltInParameterGroup)
                                If def.Name.Contains("InstallationGroup") Then bg = CType(-5000173, BuiltInParameterGroup)
                                If def.Name.Contains("Type") Then bg = CType(-5000100, BuiltInParameterGroup)
                                If def.Name.Contains("BowlCapacity") Then bg = CType(-5000111, BuiltInParameterGroup)
                                If def.Name.Contains("Tapholes") Then bg = CType(-5000111, BuiltInParameterGroup)
                                If def.Name.Contains("Trap") Then bg = CType(-5000111, BuiltInParameterGroup)
                                If def.Name.Contains("Flush") Then bg = CType(-5000100, BuiltInParameterGroup)
                                If def.Name.Contains("WasteOutlet") Then bg = CType(-5000101, BuiltInParameterGroup)
                                If def.Name.Contains("WELSRating") Then bg = CType(-5000100, BuiltInParameterGroup)
                                If def.Name.Contains("GlazingType") Then bg = CType(-5000105, BuiltInParameterGroup)
                            End If
                            Dim fp As FamilyParameter = ferManager.AddParameter(def, bg, asInstance)
                            If canVaryinGroups Then
                                myChkSetCanVaryinGroups(fp, True, True, localDoc)
                            End If
                            ProcessFiles.errlogString = ProcessFiles.errlogString & ProcessFiles.errFiller & "added Shared Parameter: " & def.Name & ", type: " & myGetForgeName(def.GetDataType, True) & ", to group: " & LabelUtils.GetLabelFor(bg) & vbCrLf
                            Return True
                        Catch ex As Exception
                            ' If adding with the chosen group fails, the add is tried again with
                            ' INVALID before giving up.
                            Try
                                ferManager.AddParameter(def, BuiltInParameterGroup.INVALID, asInstance)
                                Return True
                            Catch ex1 As Exception
                                ProcessFiles.errlogString &= ex.Message & ex.StackTrace & vbCrLf
                                Return False
                            End Try
                        End Try
                    End If
                End If
            Next
        Next
        If t1Started Then t1.Commit()
        Return True
    End Function
    ''' <summary>
    ''' Builds the family/category text used to match rows: 'FamilyName/CategoryName' when a family
    ''' is set, otherwise the category names joined with '/', for example 'Doors/Windows'. An empty
    ''' category set gives an empty string, and a row with neither keeps its old value.
    ''' </summary>
    Public Shared Function setCatFamStr(ByRef p As projParClass)
        ' set "FamilyName/FamilyCategory"
        If p.Family IsNot Nothing Then
            p.CatFamStr = p.Family.Name & "/" & p.Family.FamilyCategory.Name
        ElseIf p.Categories IsNot Nothing Then
            Dim s1 As String = ""
            For Each cat1 As Category In p.Categories
                s1 &= cat1.Name & "/"
            Next
            s1 = trimEnd(s1, "/")
            p.CatFamStr = s1
        End If
    End Function
    ''' <summary>
    ''' Appends one grid row per projParClass in the grid's column order, clearing the grid first
    ''' when asked. Columns 11 to 15 are filled only for global parameter rows. The grid is sorted
    ''' again by its current sort column and direction because inserted rows do not take their place
    ''' in an existing sort, then it is colored. Exceptions stop the fill, but layout is always
    ''' resumed.
    ''' </summary>
    Public Shared Function dgStuffer(projPars As List(Of projParClass), ByRef dvg As DataGridView, Optional ByVal clearGrid As Boolean = True)
        If projPars Is Nothing Then Return DialogResult.OK
        dvg.SuspendLayout()
        If clearGrid Then dvg.Rows.Clear()
        Try
            For Each pc As projParClass In projPars
                Dim row As New DataGridViewRow()
                row.CreateCells(dvg)

                row.Cells(0).Value = pc.FoundIn
                row.Cells(1).Value = pc.Name
                row.Cells(2).Value = pc.GUID

                row.Cells(3).Value = pc.isType
                row.Cells(4).Value = pc.isVisible
                row.Cells(5).Value = pc.isUserModifiable
                row.Cells(6).Value = pc.SharedParameterFileDataType
                row.Cells(7).Value = pc.CanVaryinGroups
                row.Cells(8).Value = pc.Description
                row.Cells(9).Value = pc.CatFamStr
                row.Cells(10).Value = pc.Value
                If pc.GlobalParameter IsNot Nothing Then
                    row.Cells(11).Value = pc.IsDimensionDriven
                    row.Cells(12).Value = pc.isFormulaDriven
                    row.Cells(13).Value = pc.Formula
                    row.Cells(14).Value = pc.ElementCount
                    row.Cells(15).Value = pc.IsReporting
                End If
                dvg.Rows.Insert(dvg.Rows.Count, row)

            Next
            If dvg.SortedColumn IsNot Nothing Then
                If dvg.SortedColumn.HeaderCell.SortGlyphDirection = System.Windows.Forms.SortOrder.Ascending Then
                    dvg.Sort(dvg.SortedColumn(), System.ComponentModel.ListSortDirection.Ascending)
                Else
                    dvg.Sort(dvg.SortedColumn(), System.ComponentModel.ListSortDirection.Descending)
                End If
            End If
            paramManagerForm.setDGColors(dvg, projPars)
        Catch ex As Exception
            Dim s1 As String = ex.Message
            Debug.Print(ex.StackTrace)
        End Try
        dvg.PerformLayout()
        dvg.ResumeLayout()
    End Function
    ''' <summary>
    ''' List.Find predicate: exact match of GUID, name and family/category text against the Find
    ''' fields. A row without family/category text gets one computed first, which changes the row.
    ''' Any exception counts as no match.
    ''' </summary>
    Private Function FindNameGuidFam(par As projParClass) As Boolean
        Try

            If par.CatFamStr Is Nothing Then setCatFamStr(par)
            If par.GUID = FindGuidStr AndAlso par.Name = FindNameStr _
            AndAlso par.CatFamStr = FindCatFamStr Then Return True
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Like the exact match, but the row's family/category text need only contain the searched
    ''' text: 'Doors' matches a project row bound to 'Doors/Windows'.
    ''' </summary>
    Private Function FindNameGuidFamSimple(par As projParClass) As Boolean
        Try
            If par.CatFamStr Is Nothing Then setCatFamStr(par)
            If par.GUID = FindGuidStr AndAlso par.Name = FindNameStr AndAlso par.CatFamStr.Contains(FindCatFamStr) Then Return True
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Family-editor match on GUID and name plus FoundIn 'This Family', since separate definitions
    ''' there can share both.
    ''' </summary>
    Private Function FindNameGuidParinFam(par As projParClass) As Boolean
        Try
            If par.GUID = FindGuidStr AndAlso par.Name = FindNameStr _
            AndAlso par.FoundIn = "This Family" Then Return True
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' GUID-only match. A searched GUID containing 'not' in any case, such as 'Not Shared', never
    ''' matches, so rows without a real GUID are never grouped together.
    ''' </summary>
    Private Function FindGuid(par As projParClass) As Boolean
        If FindGuidStr.ToLower.Contains("not") Then Return False
        If par.GUID = FindGuidStr Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Matches rows with the searched GUID that are already marked ': Multi Def'.
    ''' </summary>
    Private Function FindGuidMultiDef(par As projParClass) As Boolean
        If FindGuidStr.ToLower.Contains("not") Then Return False
        If par.GUID = FindGuidStr AndAlso par.FoundIn.Contains("Multi") Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Filter for family collection: only editable families pass, and with ignore2D view-based
    ''' families are dropped as well. Non-family elements and non-editable families return False.
    ''' </summary>
    Public Shared Function includeFamily(e As Element, ignore2D As Boolean) As Boolean
        Dim fam As Family = TryCast(e, Family) : If fam Is Nothing Then Return False
        If fam.IsEditable Then
            If ignore2D Then
                If fam.FamilyPlacementType.Equals(FamilyPlacementType.ViewBased) Then Return False
            End If
            Return True
        End If
    End Function
    ''' <summary>
    ''' Builds a grid row for a shared parameter read from a loaded family: its definition, group,
    ''' family, GUID, data type, the family's category and the value on the first family type. A
    ''' Nothing or non-shared parameter gives Nothing. FoundIn is set to 'Family Type' and isType
    ''' comes from the caller.
    ''' </summary>
    Public Function parameterAsProjParClass(par As Parameter, Optional fam As Family = Nothing, Optional isType As Boolean = True) As projParClass
        Dim pp As New projParClass
        If par Is Nothing Then Return Nothing
        If Not par.IsShared Then Return Nothing
        Dim definition As InternalDefinition = par.Definition
        pp.Definition = definition
        pp.ParameterGroup = definition.ParameterGroup.ToString
        pp.Parameter = par
        pp.Family = fam
        pp.FamilyId = fam.Id
        pp.Name = definition.Name
        pp.isVisible = definition.Visible
        pp.FoundIn = "Family Type"
        If par.IsShared Then
            pp.GUID = par.GUID.ToString
            pp.IsShared = True
        Else
            pp.IsShared = False
            pp.GUID = "Not Shared"
        End If
        pp.ParameterType = definition.GetDataType()
        pp.isType = isType
        Dim categories As New CategorySet
        categories.Insert(fam.FamilyCategory)
        pp.Value = GetSetParVal(myGetElement(myGETFamilySymbolIds(fam).First, Nothing), pp.Name, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
        pp.Categories = categories
        setCatFamStr(pp)
        Return pp
    End Function

    ''' <summary>
    ''' In a family document, lists each shared family parameter as a 'This Family' row with its
    ''' FamilyParameter and type or instance flag; non-shared parameters are left out. Returns
    ''' Nothing for a project document and sets header to the column titles.
    ''' </summary>
    Public Shared Function getfamilyDocPars(Optional localdoc As Document = Nothing, Optional ByVal fieldSplit As String = "{",
                          Optional ByVal rowSplit As String = "}", Optional ByRef header As String = Nothing) As List(Of projParClass)
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        If Not localdoc.IsFamilyDocument Then Return Nothing

        Dim all1 As New List(Of projParClass)
        For Each ele1 As FamilyParameter In localdoc.FamilyManager.Parameters
            Dim pjp1 As New projParClass
            If ele1.IsShared Then 'Checks to see if the parameter element is shared.

                Dim ParamDef As InternalDefinition = ele1.Definition
                pjp1.Definition = ParamDef
                pjp1.ParameterGroup = ParamDef.ParameterGroup.ToString
                pjp1.Name = ParamDef.Name
                pjp1.isVisible = ParamDef.Visible
                pjp1.FoundIn = "This Family"
                If ele1.IsShared Then
                    pjp1.GUID = ele1.GUID.ToString
                    pjp1.IsShared = True
                Else
                    pjp1.IsShared = False
                    pjp1.GUID = "Not Shared"
                End If

                pjp1.ParameterType = ParamDef.GetDataType()

                pjp1.isType = Not ele1.IsInstance
                pjp1.familyParameter = ele1
                all1.Add(pjp1)
            End If
        Next
        header = "Found In" & fieldSplit & "Parameter" & fieldSplit & "GUID" & fieldSplit & "Is Type" & fieldSplit & "Is Visible" & fieldSplit & "Type" & fieldSplit & "Family / Category" & fieldSplit & "Family Category"
        Return all1
    End Function
    ''' <summary>
    ''' Lists shared parameters of families for the grid. Families come from scanThisfam, from all
    ''' families passing includeFamily, or from one picked instance or tag, widened to every family
    ''' of its category when scanFamilyCategory is set. Cancelling the pick returns Nothing.
    ''' </summary>
    Public Shared Function getfamilyPars(Optional localdoc As Document = Nothing, Optional ByVal fieldSplit As String = "{",
                        Optional ByVal rowSplit As String = "}", Optional ByRef header As String = Nothing,
                       Optional ignore2d As Boolean = False, Optional pickAFamily As Boolean = False, Optional scanThisfam As Family = Nothing, Optional scanFamilyCategory As Boolean = False) As List(Of projParClass)

        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Dim fSets As New FilteredElementCollector(localdoc)
        Dim fclaFilter As New ElementClassFilter(GetType(Family))
        Dim de As New List(Of Element)
        If scanThisfam IsNot Nothing Then
            de.Add(scanThisfam)
        ElseIf Not pickAFamily Then
            de = fSets.WherePasses(fclaFilter).Where(Function(el) includeFamily(el, ignore2d)).ToList()
        Else
            Dim e As Element = pickAnElement("Pick a family instance", New FamilyInstanceandTagSelectionFilter(Nothing))
            If e IsNot Nothing Then
                Dim fi As FamilyInstance = TryCast(e, FamilyInstance)
                If fi IsNot Nothing Then
                    If scanFamilyCategory Then
                        Dim fli As List(Of Family) = getFamiliesOfCategories(myAsCategorySet(fi.Symbol.Family.FamilyCategory), Nothing)
                        de.AddRange(fli.AsEnumerable())
                    Else
                        de.Add(fi.Symbol.Family)
                    End If
                Else
                    Dim tag As IndependentTag = TryCast(e, IndependentTag)
                    If tag IsNot Nothing Then
                        Dim typeh As FamilySymbol = TryCast(myGetElement(tag.GetTypeId, localdoc), FamilySymbol)
                        If scanFamilyCategory Then
                            Dim fli As List(Of Family) = getFamiliesOfCategories(myAsCategorySet(typeh.Family.FamilyCategory), Nothing)
                            de.AddRange(fli.AsEnumerable())
                        ElseIf typeh IsNot Nothing Then
                            de.Add(typeh.Family)
                        End If
                    End If
                End If
            Else
                Return Nothing
            End If
        End If
        Dim all1 As New List(Of projParClass)
        With Utils.progressBar(de.Count, "Processing Families: " & de.Count.ToString, True)
            Dim i As Integer = 0
            For Each fam As Family In de
                i += 1
                .Text = "Processing Family: " & i.ToString & " of " & de.Count
                .label.Text = fam.Name
                .pBar.PerformStep()
                System.Windows.Forms.Application.DoEvents()
                If fam.IsEditable Then
                    If Not (ignore2d And fam.FamilyPlacementType.Equals(FamilyPlacementType.ViewBased)) Then
                        Dim familysymbols As List(Of FamilySymbol) = getFamilySymbols(fam)
                        If familysymbols.Count = 0 Then Continue For
                        ' Tag families are opened in the editor and their SharedParameterElements
                        ' listed as 'TAG SharedParameterElement' rows; the editor copy is closed
                        ' without saving.
                        If fam.FamilyCategory.IsTagCategory Then
                            Dim ppv As Document = localdoc.EditFamily(fam)
                            If ppv IsNot Nothing Then
                                For Each ssp As SharedParameterElement In getallSharedparameterelements("", ppv)
                                    Dim ppp As InternalDefinition = CType(ssp, ParameterElement).GetDefinition()
                                    all1.Add(New projParClass With {.Name = ssp.Name, .GUID = ssp.GuidValue.ToString, .FoundIn = "TAG SharedParameterElement", .ParameterType = ppp.GetDataType, .ID = ssp.Id, .Family = fam, .FamilyId = fam.Id, .CatFamStr = fam.Name & "/" & fam.FamilyCategory.Name})
                                Next
                            End If
                            ppv.Close(False)
                        Else

                            Dim parList As List(Of projParClass) = Nothing
                            ' Type parameters are read from the first family type only.
                            For Each ele1 As Parameter In familysymbols(0).Parameters 'Checks to see if the parameter element is shared.
                                Dim pjp1 As New projParClass
                                If ele1.IsShared Then
                                    Dim ParamDef As InternalDefinition = ele1.Definition
                                    pjp1.Definition = ParamDef
                                    pjp1.ParameterGroup = ParamDef.ParameterGroup.ToString
                                    pjp1.Parameter = ele1
                                    pjp1.Family = fam
                                    pjp1.Name = ParamDef.Name
                                    pjp1.isVisible = ParamDef.Visible
                                    pjp1.FoundIn = "Family Type"
                                    If ele1.IsShared Then
                                        pjp1.GUID = ele1.GUID.ToString
                                        pjp1.IsShared = True
                                    Else
                                        pjp1.IsShared = False
                                        pjp1.GUID = "Not Shared"
                                    End If
                                    ' A shared parameter whose name matches a project binding on
                                    ' the family's category may come from the project, so it is
                                    ' kept only when the family itself defines that GUID. The
                                    ' family's own shared parameters are loaded once per family,
                                    ' on first need.
                                    If isParProjectBound(ele1, fam.FamilyCategory, fam.Document) Then
                                        If parList Is Nothing Then parList = loadAndGetSharedFamilyParameters(fam, fam.Document, False, False)
                                        For Each pjc As projParClass In parList
                                            If pjp1.GUID = pjc.GUID Then GoTo boundPar
                                        Next
                                        Continue For
                                    End If
boundPar:
                                    pjp1.ParameterType = ParamDef.GetDataType()
                                    pjp1.isType = True
                                    Dim categories As New CategorySet
                                    categories.Insert(fam.FamilyCategory)
                                    pjp1.Value = GetSetParVal(myGetElement(myGETFamilySymbolIds(fam).First, Nothing), pjp1.Name, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                    pjp1.Categories = categories
                                    all1.Add(pjp1)
                                End If
                            Next
                            ' Instance parameters are read from one placed instance, of the first
                            ' type that has one, and then the family is finished.
                            For Each ff As FamilySymbol In familysymbols
                                Dim fi As FamilyInstance = getFamilyInstanceOfFamilyType(ff, Nothing)
                                If fi IsNot Nothing Then
                                    For Each ele2 As Parameter In fi.Parameters 'Checks to see if the parameter element is shared.
                                        Dim pjp1 As New projParClass
                                        If ele2.IsShared Then
                                            Dim ParamDef As InternalDefinition = ele2.Definition
                                            Dim ParamDef2 As ExternalDefinition = TryCast(ele2.Definition, ExternalDefinition)
                                            pjp1.Definition = ParamDef
                                            pjp1.ParameterGroup = ParamDef.ParameterGroup.ToString
                                            pjp1.Family = fam
                                            pjp1.Name = ParamDef.Name
                                            pjp1.Parameter = ele2
                                            pjp1.isUserModifiable = ele2.UserModifiable
                                            If ParamDef2 IsNot Nothing Then
                                                pjp1.Description = ParamDef2.Description
                                            End If
                                            pjp1.isVisible = ParamDef.Visible
                                            pjp1.FoundIn = "Family Instance"
                                            pjp1.GUID = ele2.GUID.ToString
                                            If isParProjectBound(ele2, fam.FamilyCategory, fam.Document) Then
                                                If parList Is Nothing Then parList = loadAndGetSharedFamilyParameters(fam, fam.Document, False, False)
                                                For Each pjc As projParClass In parList
                                                    If pjp1.GUID = pjc.GUID Then GoTo boundParinst
                                                Next
                                                Continue For
                                            End If
boundParinst:
                                            pjp1.IsShared = True
                                            pjp1.ParameterType = ParamDef.GetDataType()
                                            pjp1.isType = False
                                            pjp1.Value = GetSetParVal(fi, pjp1.Name, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                                            all1.Add(pjp1)
                                            setCatFamStr(pjp1)
                                        End If
                                    Next
                                    GoTo nextfamily
                                End If
                            Next
                            ' When no type has a placed instance, the family is opened and its
                            ' shared instance parameters are listed as 'Loaded Family' rows.
                            Dim procfile As List(Of projParClass) = loadAndGetSharedFamilyParameters(fam, Nothing, True, ignore2d)
                            If procfile IsNot Nothing AndAlso procfile.Count > 0 Then
                                For Each ele As projParClass In procfile
                                    all1.Add(ele)
                                Next
                            End If
                        End If
nextfamily:
                        ' Abort hides the progress form and jumps past the Return, so the function
                        ' returns Nothing and the partial list is dropped.
                        If Utils.Abort Then .Hide() : Command.batchMode = False : GoTo killparj
                    End If
                End If
            Next
            .Close()
        End With
        header = "Found In" & fieldSplit & "Parameter" & fieldSplit & "GUID" & fieldSplit & "Is Type" & fieldSplit & "Is Visible" & fieldSplit & "Type" & fieldSplit & "Family / Category" & fieldSplit & "Family Category"
        Return all1
killparj:
    End Function
    ''' <summary>
    ''' Opens the family in the editor and reports whether it has a family parameter with the given
    ''' parameter's name; the editor copy is closed again.
    ''' </summary>
    Public Shared Function hardCheckofFamPar(fam As Family, par As Autodesk.Revit.DB.Parameter) As Boolean
        Dim Fdoc_local As Document = fam.Document.EditFamily(fam)
        Dim REVITfampar As FamilyParameter = getFamilyParameter(par.Definition.Name, Fdoc_local.FamilyManager.Parameters, False)
        Fdoc_local.Close()
        If REVITfampar Is Nothing Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Opens fam in the editor and returns its shared family parameters as 'Loaded Family' rows
    ''' with category, definition, group and type or instance flag; instanceOnly drops type
    ''' parameters. With ignore2d, view-based families give Nothing, and a family that cannot be
    ''' opened is logged in errlog and gives Nothing. The editor copy is closed without saving.
    ''' </summary>
    Public Shared Function loadAndGetSharedFamilyParameters(fam As Family, Optional localDoc As Document = Nothing, Optional instanceOnly As Boolean = True, Optional ignore2d As Boolean = False) As List(Of projParClass)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If ignore2d And fam.FamilyPlacementType.Equals(FamilyPlacementType.ViewBased) Then Return Nothing
        Dim fDoc_shared As Document
        Try
            fDoc_shared = localDoc.EditFamily(fam)
        Catch ex As Exception
            errlog &= "FAILED processing for " & fam.Name & ", " & fam.FamilyCategory.Name & "}"
            Return Nothing
        End Try
        If fDoc_shared Is Nothing Then Return Nothing
        Dim a12 As New List(Of projParClass)
        For Each par As FamilyParameter In fDoc_shared.FamilyManager.Parameters
            If par.IsShared Then
                ' Parameters whose GUID cannot be read are skipped.
                Try
                    par.GUID.ToString()
                Catch ex As Exception
                    Continue For
                End Try
                Dim pp As New projParClass
                pp.Family = fam
                pp.familyParameter = par
                If par.IsInstance Then
                    pp.isType = False
                Else
                    If instanceOnly Then Continue For
                    pp.isType = True
                End If
                Dim pi As InternalDefinition = par.Definition
                Dim pe As ExternalDefinition = TryCast(par.Definition, ExternalDefinition)
                pp.Name = pi.Name
                pp.isUserModifiable = par.UserModifiable
                pp.isVisible = pi.Visible
                If pe IsNot Nothing Then pp.Description = pe.Description
                pp.FoundIn = "Loaded Family"
                pp.ParameterType = pi.GetDataType
                pp.ParameterGroup = pi.ParameterGroup.ToString
                pp.GUID = par.GUID.ToString
                pp.IsShared = True
                Dim cs As New CategorySet
                cs.Insert(fDoc_shared.OwnerFamily.FamilyCategory)
                pp.Categories = cs
                pp.Definition = pi
                a12.Add(pp)
            End If
        Next
        If fDoc_shared IsNot Nothing Then fDoc_shared.Close(False)
        Return a12
    End Function
    ''' <summary>
    ''' Tells whether a project binding whose definition has the same name as par covers cat. Names,
    ''' not GUIDs, are compared, so a family parameter 'Width' counts as bound when a project
    ''' parameter 'Width' is bound to its category. Always False in a family document.
    ''' </summary>
    Public Shared Function isParProjectBound(par As Parameter, cat As Category, Optional localdoc As Document = Nothing) As Boolean
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        If localdoc.IsFamilyDocument Then Return False

        Dim proIt As DefinitionBindingMapIterator = localdoc.ParameterBindings.ForwardIterator
        While proIt.MoveNext()
            Dim def As ElementBinding = proIt.Current
            Dim prodef As InternalDefinition = proIt.Key
            If par.Definition.Name = prodef.Name AndAlso def IsNot Nothing Then
                If def.Categories.Contains(cat) Then
                    Return True
                End If
            End If
        End While
        Return False
    End Function
    ''' <summary>
    ''' Lists project parameter bindings as rows: all of them, or only those whose name equals name
    ''' ignoring case. In a family document it lists the family's shared parameters instead. Abort
    ''' returns Nothing; otherwise definitions that no element exposes are shown in a failure log
    ''' before returning.
    ''' </summary>
    Public Shared Function getProjPars(Optional localdoc As Document = Nothing, Optional ByVal fieldSplit As String = "{",
                        Optional ByVal rowSplit As String = "}", Optional ByRef header As String = Nothing, Optional foundinStr As String = "Project", Optional name As String = Nothing) As List(Of projParClass)

        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        If localdoc.IsFamilyDocument Then
            Return getfamilyDocPars(localdoc, fieldSplit, rowSplit, header)
        End If
        Dim A1 As String = ""

        If localdoc.IsFamilyDocument Then Return New List(Of projParClass)
        Dim v As BindingMap = localdoc.ParameterBindings()
        Dim it As DefinitionBindingMapIterator = v.ForwardIterator
        Dim sList As New List(Of projParClass)
        ' The progress bar is sized to the number of bindings and steps once per binding, whether
        ' or not the name filter keeps it.
        With Utils.progressBar(v.Size, "Finding Project Parameters", True)
            Dim pFailurelist As String = ""
            While (it.MoveNext())
                Dim parri As New projParClass
                Dim pp As ElementBinding = it.Current
                Dim theparameterType As String = ""
                ' The class name of the binding decides its kind: names containing 'stance' are
                ' instance bindings, and anything else is treated as a type binding.
                If pp.GetType.ToString.Contains("stance") Then
                    theparameterType = "Instance"
                    parri.isType = False
                Else
                    theparameterType = "Type"
                    parri.isType = True
                End If
                Dim H As Definition = it.Key
                Dim pd As InternalDefinition = TryCast(H, InternalDefinition)
                Dim ple As ExternalDefinition = TryCast(H, ExternalDefinition)
                .label.Text = pd.Name
                .pBar.PerformStep()
                System.Windows.Forms.Application.DoEvents()
                If String.IsNullOrWhiteSpace(name) OrElse pd.Name.ToLower = name.ToLower Then
                    parri.Name = pd.Name
                    parri.ParameterGroup = pd.ParameterGroup.ToString
                    parri.isVisible = pd.Visible
                    parri.FoundIn = foundinStr
                    parri.ParameterType = pd.GetDataType
                    parri.Definition = pd
                    If ple IsNot Nothing Then
                        parri.isUserModifiable = ple.UserModifiable
                        parri.Description = ple.Description
                    End If
                    parri.CanVaryinGroups = pd.VariesAcrossGroups
                    Dim par As Parameter = Nothing
                    If pp IsNot Nothing Then
                        Dim cs As CategorySet = pp.Categories
                        parri.Categories = pp.Categories
                        ' GUID and sharing can only be read from a Parameter, so each bound
                        ' category is tried in turn until an element of the right kind, instance
                        ' or type, exposes the definition. The first element is tried, then all of
                        ' them.
                        For Each Cat As Category In cs
                            If par Is Nothing Then
                                Dim ele As Element = Nothing
                                Dim par1 As New ElementCategoryFilter(Cat.Id)
                                Dim fc1 As New FilteredElementCollector(localdoc)
                                If theparameterType = "Instance" Then
                                    ele = fc1.WherePasses(par1).WhereElementIsNotElementType.FirstElement
                                Else
                                    ele = fc1.WherePasses(par1).WhereElementIsElementType.FirstElement
                                End If
                                If ele IsNot Nothing Then
                                    par = ele.Parameter(pd)
                                    If par Is Nothing Then
                                        'par may not be found on the first element.
                                        'Therefore cycle through all elements of this category.

                                        If theparameterType = "Instance" Then
                                            Dim fec As List(Of Element) = fc1.WherePasses(par1).WhereElementIsNotElementType.ToElements()
                                            For Each fe1 As Element In fec
                                                par = fe1.Parameter(pd)
                                                If par IsNot Nothing Then Exit For
                                            Next
                                        Else
                                            Dim fec As List(Of Element) = fc1.WherePasses(par1).WhereElementIsElementType.ToElements()
                                            For Each fe1 As Element In fec
                                                par = fe1.Parameter(pd)
                                                If par IsNot Nothing Then Exit For
                                            Next
                                        End If
                                        'otherwise report the error.
                                        If par Is Nothing Then
                                            pFailurelist &= "FAILED Parameter Definition{" & pd.Name & "{" & myGetForgeName(pd.GetDataType, True) & "}"
                                            Continue For
                                        End If
                                    End If
                                    parri.Parameter = par
                                    parri.ParameterType = par.Definition.GetDataType
                                    If par.IsShared Then
                                        parri.GUID = par.GUID.ToString
                                        parri.IsShared = True
                                    Else
                                        parri.GUID = "Not Shared"
                                        parri.IsShared = False
                                    End If
                                    parri.isUserModifiable = par.UserModifiable Or Not par.IsReadOnly
                                Else
                                    ' A category with no elements of the right kind marks the row
                                    ' 'Not Used', but a later category that does have elements can
                                    ' still replace this with the real GUID.
                                    parri.GUID = "Not Used"
                                    parri.IsShared = False
                                    parri.isUserModifiable = True
                                End If
                            End If
                        Next
                    End If
                    A1 &= rowSplit
                    setCatFamStr(parri)
                    sList.Add(parri)
                    If Utils.Abort Then .Hide() : Command.batchMode = False : GoTo killparj
                End If

            End While
            .Close()
            'failure log
            advancedErrorlogbox(pFailurelist, "Failure Log", "OK", "{", "}", "Message{Name{Type", False, "PARAMETER MANAGER", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)
        End With
        header = "Found In" & fieldSplit & "Parameter" & fieldSplit & "GUID" & fieldSplit & "Is Type" & fieldSplit & "Is Visible" & fieldSplit & "Type" & fieldSplit & "Family / Category"
        Return sList
killparj:
    End Function

    ''' <summary>
    ''' Lists the global parameters as rows with GUID 'Not Applicable', their driving flags, formula
    ''' and value. An empty list comes back in a family document or when global parameters are not
    ''' allowed.
    ''' </summary>
    Public Shared Function getGLobalPars(Optional localdoc As Document = Nothing, Optional ByVal fieldSplit As String = "{",
                       Optional ByVal rowSplit As String = "}", Optional ByRef header As String = Nothing, Optional foundinStr As String = "Global") As List(Of projParClass)
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        If localdoc.IsFamilyDocument Then Return New List(Of projParClass)
        If Not Autodesk.Revit.DB.GlobalParametersManager.AreGlobalParametersAllowed(localdoc) Then Return New List(Of projParClass)
        Dim l3 As ISet(Of ElementId) = Autodesk.Revit.DB.GlobalParametersManager.GetAllGlobalParameters(localdoc)
        Dim pjpl As New List(Of projParClass)
        For Each gid As ElementId In l3

            Dim gpjp As New projParClass
            Dim gp As GlobalParameter = myGetElement(gid, localdoc)
            gpjp.Name = gp.Name
            gpjp.GlobalParameter = gp
            gpjp.IsDimensionDriven = gp.IsDrivenByDimension
            gpjp.isFormulaDriven = gp.IsDrivenByFormula
            If gp.IsDrivenByFormula Then gpjp.Formula = gp.GetFormula
            ' ElementCount adds the affected elements and the labeled dimensions: 4 elements and 2
            ' dimensions give 6.
            gpjp.ElementCount = gp.GetAffectedElements.Count
            gpjp.ElementCount += gp.GetLabeledDimensions.Count
            gpjp.IsReporting = gp.IsReporting
            gpjp.FoundIn = foundinStr
            gpjp.GUID = "Not Applicable"
            Dim gpv As ParameterValue = gp.GetValue
            ' The class name of the value chooses the reader: a double is converted to project
            ' display units, an element id is shown by the element's name, and any other kind
            ' leaves Value unset.
            Dim gpvType As String = gpv.GetType.ToString.ToLower
            If gpvType.Contains("double") Then
                gpjp.Value = unitsNativetoProjDisplay(CStr(TryCast(gpv, DoubleParameterValue).Value), Nothing, 2).ToString
            ElseIf gpvType.Contains("string") Then
                gpjp.Value = TryCast(gpv, StringParameterValue).Value.ToString
            ElseIf gpvType.Contains("integer") Then
                gpjp.Value = TryCast(gpv, IntegerParameterValue).Value.ToString
            ElseIf gpvType.Contains("elementid") Then
                gpjp.Value = myGetElement(TryCast(gpv, ElementIdParameterValue).Value, Nothing).Name.ToString
            End If
            Dim definition As InternalDefinition = CType(gp, ParameterElement).GetDefinition
            If definition IsNot Nothing Then
                gpjp.ParameterGroup = definition.ParameterGroup.ToString
                gpjp.isVisible = definition.Visible
                gpjp.ParameterType = definition.GetDataType
                gpjp.Definition = definition
            End If
            pjpl.Add(gpjp)

        Next
        Return pjpl
    End Function
    ''' <summary>
    ''' Adds one row per key schedule for its key parameter, an instance text parameter on the
    ''' schedule's category. FoundIn and Description read 'KeySchedule - ' plus the schedule name,
    ''' which OpenView strips to find the schedule. isKey makes key rows with the same name count as
    ''' conflicts, and the GUID is 'Key'.
    ''' </summary>
    Public Shared Function getKeyPars(Optional localdoc As Document = Nothing) As List(Of projParClass)
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        If localdoc.IsFamilyDocument Then Return New List(Of projParClass)
        Dim viewsSpecialTags As List(Of ViewSchedule) = getSchedules(Nothing, Nothing, True)
        Dim pjp As New List(Of projParClass)
        If viewsSpecialTags Is Nothing OrElse viewsSpecialTags.Count = 0 Then Return pjp
        For Each view As ViewSchedule In viewsSpecialTags
            Dim keypar As New projParClass
            keypar.Name = view.KeyScheduleParameterName
            Dim cat As Category = getCatbyID(CType(view.Definition.CategoryId.IntegerValue, BuiltInCategory), CType(view, Element).Document)
            keypar.Categories = myAsCategorySet(cat)
            keypar.CatFamStr = cat.Name
            keypar.Description = "KeySchedule - " & CType(view, Element).Name
            keypar.FoundIn = "KeySchedule - " & CType(view, Element).Name
            keypar.IsShared = False : keypar.GUID = "Key"
            keypar.isType = False  'Instance parameter
            keypar.isVisible = True
            keypar.ParameterType = SpecTypeId.String.Text
            keypar.isKey = True
            pjp.Add(keypar)
        Next
        Return pjp

    End Function

End Class
