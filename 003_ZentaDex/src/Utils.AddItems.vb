' Utility helpers on the shared Utils class. They list the revision clouds in a view, swap a
' family parameter for a shared-file definition, and collect shared parameter elements and tag
' family symbols. They also grow 2D string arrays, place a text note at a picked point, add a
' parameter to a loaded family by editing and reloading it, and show a data-grid dialog with
' filters. The family-editing method relies on the shared active document and transaction helpers
' (MYactiveDoc, MYactiveTrans, transStart, transStop). It closes any open transaction on the
' active document before EditFamily and restarts a transaction with the same name afterwards.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

Partial Public Class Utils
    ''' <summary>
    ''' Collects only the revision clouds owned by view v, because the collector is scoped by the
    ''' view id. Clouds are keyed on name plus instance comment, so the first cloud found for each
    ''' key is kept, and the result comes back ordered by that key rather than by collector order.
    ''' </summary>
    Public Shared Function getRevisionClouds(v As View) As List(Of RevisionCloud)
        Dim els As List(Of Element) = (New FilteredElementCollector(v.Document, v.Id).OfClass(GetType(RevisionCloud)).ToElements)
        Dim sortedLs As New SortedList(Of String, RevisionCloud)
        For Each rc As RevisionCloud In els
            ' A missing comment concatenates as an empty string, so the key is then just the
            ' cloud's name.
            Dim theKey As String = rc.Name & rc.Parameter(BuiltInParameter.ALL_MODEL_INSTANCE_COMMENTS).AsString
            If Not sortedLs.ContainsKey(theKey) Then
                sortedLs.Add(theKey, rc)
            End If
        Next
        Return sortedLs.Values.ToList
    End Function
    ''' <summary>
    ''' Builds the same name and comment keys as getRevisionClouds, but with ", " between the parts,
    ''' and returns them as sorted, distinct lines joined by CRLF. A view with no clouds returns an
    ''' empty string straight away.
    ''' </summary>
    Public Shared Function getRevisionCloudComments(v As View) As String
        Dim els As List(Of Element) = (New FilteredElementCollector(v.Document, v.Id).OfClass(GetType(RevisionCloud)).ToElements)
        If els.Count = 0 Then Return ""
        Dim ret As String = ""
        Dim keyS As String

        ' A non-generic SortedList is used here only for its key uniqueness and ordering; each
        ' value is a copy of its key.
        Dim sortedLs As New SortedList()
        For Each rc As RevisionCloud In els
            Dim eID As ElementId
            eID = rc.RevisionId
            Dim rev As Revision = v.Document.GetElement(eID)
            keyS = rc.Name & ", " & rc.Parameter(BuiltInParameter.ALL_MODEL_INSTANCE_COMMENTS).AsString
            If Not sortedLs.ContainsKey(keyS) Then
                sortedLs.Add(keyS, keyS)
            End If
        Next
        For Each key As String In sortedLs.Keys
            ret &= key & vbCrLf
        Next
        ' Strips the line break appended after the final key, so for two keys the result is "A, x"
        ' & vbCrLf & "B, y" with no trailing break.
        ret = ret.trimEnd(vbCrLf)
        Return ret
    End Function
    ''' <summary>
    ''' Uses the shared definition named parName, or when no name is given or found, the one in the
    ''' shared parameters file with fampar's GUID (a shared fampar only). Log entries are prefixed
    ''' with errFiller, separate fields with { and end with }.
    ''' </summary>
    Public Shared Function replaceSharedFamilyParWithExternalDefinitionSharedParameter(
                fampar As FamilyParameter,
                fdoc As Document,
           Optional parName As String = Nothing,
                    Optional ByRef log As String = "",
                Optional errFiller As String = ""
                ) As Boolean
        If fampar Is Nothing Then
            log &= errFiller & "No existing Family Parameter provided. Replacement FAILED}"
            Return False
        End If
        ' A lookup by parName takes precedence; the GUID lookup below runs only when that fails.
        Dim newPar As ExternalDefinition = Nothing
        If Not String.IsNullOrWhiteSpace(parName) Then
            newPar = ParameterGetSharedDefinition(parName, "")
        End If
        Dim existingGUID As String = ""
        If fampar.IsShared Then
            existingGUID = fampar.GUID.ToString
        End If
        ' Falls back to the definition in the current shared parameters file that has fampar's
        ' GUID; this path exists only for shared parameters, since a non-shared one has no GUID.
        If newPar Is Nothing AndAlso fampar.IsShared Then
            Debug.Print(fampar.Definition.Name)
            newPar = ParameterGetSharedDefinitionbyGuid(fampar.GUID, getSharedParsFile(Nothing, False).Filename)
            If newPar IsNot Nothing Then log &= errFiller & "Retrieved Shared parameter by GUID{Parameter is now named{" & newPar.Name & "}"
        End If
        ' With errFiller "" and parName "Width", this logs "Error: Shared parameter{Width{does not
        ' exist in Shared Parameter file.}".
        If newPar Is Nothing Then
            log &= errFiller & "Error: Shared parameter{" & parName & "{does not exist in Shared Parameter file.}"
            Return False
        End If
        ' The temporary name frees the original name, so the external definition can take over
        ' even when it has the same name as fampar; the data type is appended to the name.
        Dim tmpName As String = "Tmp" & "_" & fampar.Definition.GetDataType.myForgeasOldString
        Dim grp As BuiltInParameterGroup = fampar.Definition.ParameterGroup
        Dim existingName As String = fampar.Definition.Name

        Dim newtrans As New Transaction(fdoc, "Replace Parameter")
        If Not fdoc.IsModifiable Then newtrans.Start()
        Dim tmppar As FamilyParameter = Nothing
        ' A shared parameter is first turned into a non-shared one called tmpName, while a
        ' non-shared parameter is simply renamed; either way tmppar is a non-shared parameter
        ' under the temporary name.
        If fampar.IsShared Then
            tmppar = fdoc.FamilyManager.ReplaceParameter(fampar, tmpName, grp, fampar.IsInstance)
            fdoc.FamilyManager.RemoveParameter(fampar)
        Else
            fdoc.FamilyManager.RenameParameter(fampar, tmpName)
            tmppar = fampar
        End If
        ' Swaps the temporary parameter for the external definition, keeping the original group
        ' and instance/type setting.
        fampar = fdoc.FamilyManager.ReplaceParameter(tmppar, newPar, grp, tmppar.IsInstance)

        If newtrans.HasStarted Then newtrans.Commit()
        log &= errFiller & "Replaced shared parameter{" & existingName & "{with{" & fampar.Definition.Name & "}"
        ' Equal names mean only the GUID changed, so an extra log entry records the old and new
        ' GUID.
        If existingName = fampar.Definition.Name Then
            log &= errFiller & "Updated GUID{" & existingGUID & "{to{" & fampar.GUID.ToString & "}"
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns every SharedParameterElement in the document (the active one when none is given),
    ''' or, when name is not blank, only those whose Name equals it exactly, with case mattering.
    ''' </summary>
    Public Shared Function getallSharedparameterelements(Optional name As String = "", Optional localdoc As Document = Nothing) As List(Of SharedParameterElement)
        If localdoc Is Nothing Then localdoc = MYactiveDoc.doc
        Dim shParfilter = New ElementClassFilter(GetType(SharedParameterElement))
        Dim ShparCollectors As IList(Of Element) = (New FilteredElementCollector(localdoc)).WherePasses(shParfilter).ToElements()

        Dim sparels As New List(Of SharedParameterElement)
        For Each shpel As SharedParameterElement In ShparCollectors
            If Not String.IsNullOrWhiteSpace(name) Then
                If name = shpel.Name Then sparels.Add(shpel)
            Else
                sparels.Add(shpel)

            End If
        Next

        Return sparels
    End Function
    ''' <summary>
    ''' Returns the family symbols of category cat, or every family symbol type in the document when
    ''' allTags is True, in which case cat is ignored.
    ''' </summary>
    Public Shared Function getTagTypesOfCategory(cat As BuiltInCategory,
            Optional localDoc As Document = Nothing,
            Optional allTags As Boolean = False
                        ) As List(Of FamilySymbol)
        Dim bic = cat
        Dim tt As New List(Of FamilySymbol)
        setToMyActiveDocIfNothing(localDoc)
        If Not allTags Then
            Dim collector = New FilteredElementCollector(localDoc)
            ' The Where result is not kept; OfClass and WhereElementIsElementType narrow the
            ' collector itself, so the category test is done by the check inside the loop.
            collector.OfClass(GetType(FamilySymbol)).WhereElementIsElementType.ToElements.Where(Function(pFilter) pFilter.Category.Id.IntegerValue = bic)

            For Each fs As FamilySymbol In collector
                ' Category ids of built-in categories equal the integer value of the
                ' BuiltInCategory enum, which is why the enum can be compared directly.
                If fs.Category.Id.IntegerValue = bic Then
                    tt.Add(fs)
                End If

            Next fs
        Else
            Dim collector = New FilteredElementCollector(localDoc)
            collector.OfClass(GetType(FamilySymbol)).WhereElementIsElementType.ToElements()
            For Each fs As FamilySymbol In collector
                tt.Add(fs)
            Next

        End If

        Return tt
    End Function
    ''' <summary>
    ''' famAndTypeName has the form "Family:Type"; "&lt;None&gt;" returns Nothing without a message,
    ''' and a name without a colon shows a message and returns Nothing.
    ''' </summary>
    Public Shared Function getTagTypebyFamNameandTypeName(cat As BuiltInCategory, famAndTypeName As String,
            Optional localDoc As Document = Nothing
                                                            ) As FamilySymbol
        setToMyActiveDocIfNothing(localDoc)
        If famAndTypeName = "<None>" Then Return Nothing
        If Not famAndTypeName.Contains(":") Then
            MsgBox("Invalid call to getTagTypebyFamNameandTypeName. Aborted")
            Return Nothing
        End If
        ' Only the first two parts are used, so for "Tag:Type:Extra" the text after the second
        ' colon is ignored.
        Dim parts As String() = famAndTypeName.Split(":")

        Dim collector = New FilteredElementCollector(localDoc)
        collector.OfClass(GetType(FamilySymbol)).WhereElementIsElementType.Where(Function(pFilter) pFilter.Category.Id.IntegerValue = cat)


        For Each fs As FamilySymbol In collector
            If fs.Category.Id.IntegerValue = cat Then
                ' A type part of "*" matches any type, so "My Tag:*" returns the first symbol of
                ' the category whose family name is "my tag" in any case; otherwise family and
                ' type must both match, ignoring case.
                If parts(1) = "*" Then
                    If fs.FamilyName.ToLower.Equals(parts(0).ToLower) Then
                        Return fs
                    End If

                Else
                    If fs.Name.ToLower.Equals(parts(1).ToLower) And fs.FamilyName.ToLower.Equals(parts(0).ToLower) Then
                        Return fs
                    End If

                End If
            End If

        Next fs


        Return Nothing
    End Function
    ''' <summary>
    ''' Returns a copy of arr with extra columns on the right; for a 2x3 array (upper bounds 1,2)
    ''' and columns 2, the new array has upper bounds 1,4 and columns 3 and 4 hold value in every
    ''' row.
    ''' </summary>
    Public Shared Function addColumnstoArray(arr As String(,), Optional columns As Integer = 1, Optional value As String = "") As String(,)
        Dim newarr(arr.GetUpperBound(0), arr.GetUpperBound(1) + columns) As String
        initArray(newarr, "", False)
        For r As Integer = 0 To arr.GetUpperBound(0)
            For c = 0 To arr.GetUpperBound(1)
                newarr(r, c) = arr(r, c)
            Next
        Next
        For r As Integer = 0 To arr.GetUpperBound(0)
            For c = arr.GetUpperBound(1) + 1 To newarr.GetUpperBound(1)
                newarr(r, c) = value
            Next
        Next
        Return newarr
    End Function
    Public Shared Sub addExportCMStoDataGridView(dgv As DataGridView)
        ' The string holds three label and command pairs, with "{" between a label and its command
        ' and "}" between pairs; these are handed to stringToArray with those two separators.
        Dim s As String(,) = stringToArray("Select All{SelectAll}Select None{SelectNone}Export to Excel{ExportToExcel", False, "}", "{", -1, -1)
        Dim cms = New dynamicCMS(s, "cmsPurge", True, True)
        cms.DataGridView = dgv
        Dim f As System.Windows.Forms.Form = Nothing
        ' Looks up the form that contains the grid through myControlParent, so the menu can be
        ' given it as well as the grid.
        myControlParent(dgv, f)
        cms.Form = f
        dgv.ContextMenuStrip = cms.cmsPub
    End Sub
    ''' <summary>
    ''' Asks the user to pick the note's location; a cancelled or failed pick throws, and the
    ''' function then exits returning Nothing without creating anything.
    ''' </summary>
    Public Shared Function addNote(mess As String, mdoc As UIDocument, tStyle As TextNoteType) As TextNote
        Dim xyz As New XYZ(0, 0, 0)
        Dim nNote As TextNote = Nothing
        Try
            xyz = mdoc.Selection.PickPoint(ObjectSnapTypes.None, "Location of Legend")
        Catch ex As System.Exception

            Exit Function
        End Try
        Dim vecScaleFactor As XYZ = New XYZ(1, 0, 0)
        Dim vecOrientation = New XYZ(0, 0, 1)
        ' The note is created between transStart and transStop, so any changes to the document
        ' stay inside that transaction.
        transStart("AddNote", False)

        Dim x As TextNote = TextNote.Create(mdoc.Document, mdoc.ActiveView.Id, xyz, mess, tStyle.Id)
        x.TextNoteType = tStyle
        transStop(False, False, False)
        Return x
    End Function
    ''' <summary>
    ''' Adds a non-shared parameter to family by opening it for editing, setting defValue on every
    ''' type and loading it back; the ByRef family then refers to the reloaded family.
    ''' </summary>
    Public Shared Function addProjectParameterToFamilyForge(ByRef family As Family, parName As String,
                   grp As ForgeTypeId, partype As ForgeTypeId,
                                                         isInstance As Boolean,
                                                         Optional defValue As String = "") As Boolean
        Dim wasOpened As Boolean = MYactiveDoc.doc.IsModifiable
        Dim tName As String = "ZentaDex"
        If wasOpened Then
            tName = MYactiveTrans.trans.GetName
            transStop(True, False, False)
        End If
        ' If the document is still modifiable after the stop, the edit cannot proceed and the
        ' function returns False.
        If MYactiveDoc.doc.IsModifiable Then
            MsgBox("Unable to close document transaction")
            Return False
        End If
        Dim famDoc As Document = MYactiveDoc.doc.EditFamily(family)
        If famDoc IsNot Nothing AndAlso famDoc.IsFamilyDocument Then
            ' Creates the parameter with the requested group, data type and instance flag before
            ' values are set for the family's types.
            chkCreateNonSharedParameterAndAssociateCatsforge(parName, True, partype, isInstance, famDoc, False, Nothing, grp)
            Using f_tx As Transaction = New Transaction(famDoc, "AddParameter")

                ProcessFiles.getSetParValForAllTypes(famDoc, famDoc.FamilyManager.Parameters, parName, defValue, "")
            End Using

            Using f_tx As Transaction = New Transaction(MYactiveDoc.doc, "Load Family")

                'load the family back into our document, overwriting the old family
                family = famDoc.LoadFamily(MYactiveDoc.doc, New ArFamilyLoadOptionsNoOverwrite())

            End Using
        End If
        If wasOpened Then transStart(tName, False)

        ' True is returned even when EditFamily gave no family document, as long as the
        ' transaction could be closed.
        Return True
    End Function
    ''' <summary>
    ''' Returns a line break only when val is True, so a caller can append one conditionally inline;
    ''' addTab below works the same way with a tab.
    ''' </summary>
    Public Shared Function addReturn(val As Boolean) As String
        If val Then Return vbCrLf
        Return ""
    End Function
    ''' <summary>
    ''' Returns a copy of arr with extra rows, or Nothing when arr is Nothing; with 3 rows, rows 2
    ''' and insertBefore True, the originals move to rows 2 to 4 and rows 0 and 1 are left as
    ''' initArray set them from setValuesTo.
    ''' </summary>
    Public Shared Function addRowstoArray(arr As String(,),
                                          Optional rows As Integer = 1,
                                          Optional insertBefore As Boolean = False,
                                          Optional setValuesTo As String = "") As String(,)
        If arr Is Nothing Then Return Nothing
        Dim newarr(arr.GetUpperBound(0) + rows, arr.GetUpperBound(1)) As String
        initArray(newarr, setValuesTo, False)

        Dim InsertPos As Integer = 0
        If insertBefore Then
            InsertPos = rows
        End If
        For r As Integer = 0 To arr.GetUpperBound(0)
            For c = 0 To arr.GetUpperBound(1)
                newarr(r + InsertPos, c) = arr(r, c)
            Next
        Next
        Return newarr
    End Function
    ''' <summary>
    ''' "C:\a" becomes "C:\a\" while "C:\a\" is unchanged; for an empty string LastIndexOf gives -1,
    ''' which equals Length - 1, so "" is returned unchanged.
    ''' </summary>
    Public Shared Function addSlashtoFolder(folder As String) As String
        If folder.LastIndexOf("\").Equals(folder.Length - 1) Then Return folder
        Return folder & "\"
    End Function
    Public Shared Function addTab(val As Boolean) As String
        If val Then Return vbTab
        Return ""
    End Function
    ''' <summary>
    ''' Shows data in a modal grid form and returns the DialogResult, or the form's returnValue when
    ''' returnSelection is True and a value was set. Column headers come from header, or from row 0
    ''' of data when header is Nothing.
    ''' </summary>
    Public Shared Function advancedErrorlogbox(data As String(,),
                                                    titleText As String,
                               Optional cmdButton As String = "Apply",
                               Optional fieldSplitChar As String = ",",
                               Optional header As String = Nothing,
                               Optional returnSelection As Boolean = False,
                               Optional widthMultiplier As Integer = 1,
                               Optional rowsplitchar As String = vbCrLf,
                               Optional asArray As Boolean = True,
                               Optional helpReference As String = Nothing,
                               Optional hideId As Boolean = False,
                               Optional timer As Integer = 0,
                               Optional horizScroll As Boolean = False,
                               Optional widths As String() = Nothing,
                               Optional addFilters As Boolean = True,
                               Optional sortReturnValues As Boolean = True,
                               Optional highlightVals As Boolean = False,
                               Optional valsForHighlight As String() = Nothing,
                               Optional turnOffColumnHeaders As Boolean = False,
                               Optional simpleForm As Boolean = False,
                               Optional newFilters As Boolean = False,
                               Optional allparsIn As String() = Nothing,
                               Optional defaultParsIn As String() = Nothing,
                               Optional elementsToUse As List(Of Element) = Nothing,
                               Optional selectAll As Boolean = False,
                               Optional saveSuffix As String = "",
                               Optional refsToUse As List(Of Reference) = Nothing,
                               Optional showParPicker As Boolean = False
                               ) As Object
        ' With no saveSuffix, the name of a calling type further up the stack is used, so settings
        ' saved by the form are kept apart for each caller.
        If saveSuffix = "" Then saveSuffix = dgAddFilters.getCallingRoutine(3)
        Dim dg As New dataViewGridForm(timer, True, sortReturnValues, saveSuffix, showParPicker, simpleForm, hideId, selectAll)
        If horizScroll Then dg.DataGridView.ScrollBars = ScrollBars.Both
        dataViewGridForm.fieldsplitchar = fieldSplitChar
        dataViewGridForm.rowsplitchar = rowsplitchar
        If helpReference IsNot Nothing Then
            dg.HelpProvider1.SetHelpKeyword(dg, helpReference)
        End If
        dataViewGridForm.fieldsplitchar = fieldSplitChar
        dataViewGridForm.rowsplitchar = rowsplitchar
        dg.Width = dg.Width * widthMultiplier
        dg.Text = titleText
        dg.cmdOK.Text = cmdButton
        Dim ar() As String
        If header IsNot Nothing Then
            ar = header.Split(fieldSplitChar)
        Else
            ReDim ar(data.GetUpperBound(1))
            For c As Integer = 0 To ar.GetUpperBound(0)
                ar(c) = data(0, c)
            Next
        End If
        ' In array mode the columns are added one by one and filled by dataGridViewStuffer;
        ' otherwise the grid is bound to a DataTable built from the same data and headers.
        If asArray Then
            For c As Integer = 0 To ar.GetUpperBound(0)
                dg.DataGridView.Columns.Add(ar(c), ar(c))
                ' When hideId is True, any column whose header contains "ID", with case mattering,
                ' is hidden.
                If hideId Then
                    If ar(c).Contains("ID") Then
                        dg.DataGridView.Columns(c).Visible = False
                    End If
                End If
            Next
            formControls.dataGridViewStuffer(data, dg.DataGridView, True, 64, False, ar, False, False, False, False, Nothing, True)
        Else
            dg.DataGridView.DataSource = arrayToDataTable(data, ar)
        End If

        For c As Integer = 0 To dg.DataGridView.Columns.Count - 1
            dg.DataGridView.Columns(c).DefaultCellStyle.WrapMode = DataGridViewTriState.True
            ' Cells in columns whose header contains "Color" are parsed as colours with ":"
            ' between the parts, and their back colour is set when parsing gives a colour.
            If dg.DataGridView.Columns(c).HeaderText.Contains("Color") Then
                For r As Integer = 0 To dg.DataGridView.RowCount - 1
                    Dim c1 As System.Drawing.Color = string2drawingColor(dg.DataGridView(c, r).Value, ":", False)
                    If c1 <> Nothing Then
                        dg.DataGridView(c, r).Style.BackColor = c1
                    End If
                Next
            End If
        Next
        ' Cells whose lower-cased text matches one of the words are shown in red; when no words
        ' are given, "unable", "fail" and "not found" are used.
        If highlightVals Then
            If valsForHighlight Is Nothing Then
                valsForHighlight = {"unable", "fail", "not found"}
            End If
            For Each row As DataGridViewRow In dg.DataGridView.Rows
                For Each v As DataGridViewCell In row.Cells
                    If v.Value IsNot Nothing Then
                        If ExtensionsModule.myValue(v).ToLower.myContainsValue(valsForHighlight, False) Then
                            v.Style.BackColor = System.Drawing.Color.Red
                        End If
                    End If

                Next
            Next
        End If
        If widths IsNot Nothing Then
            ' Widths are applied only up to the smaller of the widths array and the column count,
            ' so a short or long widths array cannot index past either.
            For c As Integer = 0 To Math.Min(widths.GetUpperBound(0), dg.DataGridView.ColumnCount - 1)
                dg.DataGridView.Columns(c).Width = widths(c)
            Next
        End If
        If turnOffColumnHeaders Then dg.DataGridView.ColumnHeadersVisible = False
        If addFilters Then
            ' The newer filters need all three of allparsIn, defaultParsIn and elementsToUse; if
            ' any is missing the option is turned off, and a message appears only when
            ' Command.debugAr is set.
            If newFilters = True And (allparsIn Is Nothing Or defaultParsIn Is Nothing Or elementsToUse Is Nothing) Then
                If Command.debugAr Then
                    MsgBox("You have Not passed in Parameters and Elements. You cannot use 'NewFilters=True' option")
                End If
                newFilters = False
            End If
            If Not newFilters Then
                dataViewGridForm.dgFilters = New dgAddFiltersNew(dg.DataGridView, data,
                                                                   True, True, 0, False, getCallingRoutine(3), False)
            Else
                If refsToUse Is Nothing Then
                    dataViewGridForm.dgFilters = New dgAddFiltersNew(dg.DataGridView, allparsIn, defaultParsIn, elementsToUse, True, True, 40, False, True, getCallingRoutine(3), True)
                Else
                    ' References that cannot be resolved to an element are skipped, so the filters
                    ' receive only the elements that were found.
                    Dim els As New List(Of Element)
                    For Each ref As Reference In refsToUse
                        Dim el = ref.myGetElement(Nothing)
                        If el IsNot Nothing Then
                            els.Add(el)
                        End If
                    Next
                    dataViewGridForm.dgFilters = New dgAddFiltersNew(dg.DataGridView, allparsIn, defaultParsIn, els, True, True, 40, False, True, getCallingRoutine(3), True)
                End If
            End If
        End If
        Dim result As DialogResult = dg.ShowDialog

        ' Because the return type is Object, a caller gets either returnValue or a DialogResult
        ' and must check which one it received.
        If returnSelection And dataViewGridForm.returnValue <> Nothing Then
            Return dataViewGridForm.returnValue
        End If
        Return result
    End Function
    ''' <summary>
    ''' Frame 0 is this function and frame 1 its caller; called with 3 from advancedErrorlogbox, it
    ''' names the type two levels above advancedErrorlogbox. The short type name is returned, not
    ''' the method name, and "Unknown" is returned when the method has no declaring type.
    ''' </summary>
    Public Shared Function getCallingRoutine(Optional frameNo As Integer = 3) As String
        Dim caller As System.Reflection.MethodBase = New StackTrace().GetFrame(frameNo).GetMethod()
        If caller.DeclaringType IsNot Nothing Then
            Debug.Print("Called by: " & caller.DeclaringType.FullName)
            Return caller.DeclaringType.Name
        End If
        Return "Unknown"
    End Function
End Class
