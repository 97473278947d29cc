' Exports Revit element and type parameters to a spreadsheet and imports edited values back,
' through a dialog that is shown again after each OK. main opens a transaction, fills the form and
' acts on the button that had focus: exportTypes for element types, getCatPars then tableParVals
' for categories, or importMulti for an import. getCatPars builds the headers and returns by
' reference the elements it gathered, so tableParVals tables the same set. Shared fields keep
' checkbox state, ticked categories and saved definitions across passes and runs. importMulti
' picks its mode from the first cell of a header row: UniqueID, Category or Type.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' Runs in manual transaction mode, so the command opens and closes its own transactions through
''' transStart and transStop instead of Revit wrapping it in one. All fields are Shared. Their
''' values outlive a single run of the command and are visible to every method here, including the
''' Shared table builders.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)> <Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)> Public Class ImportExportAnything
    Implements IExternalCommand
    ''' <summary>
    ''' Application object, set at the start of Execute. Nothing else in this class assigns it.
    ''' </summary>
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' Spreadsheet path used for both export and import. main copies it from the form's file box on
    ''' every dialog pass. importMulti replaces it when given a passedFileName, so later callers see
    ''' whichever path was set last.
    ''' </summary>
    Public Shared outFile As String
    ''' <summary>
    ''' cbType, cbHost, cbHostType and cbRoom are copied from the form on each OK. The table
    ''' builders read them to add the "Type:", "Host:", "HostType:" and "Room:" column groups.
    ''' tableParVals sets all four to True when allHostPars is passed. Because they are shared, that
    ''' setting stays until the next OK overwrites them.
    ''' </summary>
    Public Shared cbType As Boolean
    Public Shared cbHost As Boolean
    Public Shared cbHostType As Boolean
    Public Shared cbRoom As Boolean
    Public Shared cbCommon As Boolean
    ''' <summary>
    ''' Ticked category names joined with "/", for example "Doors/Walls". It is rebuilt on every OK
    ''' and read by checkedItem when main fills the category list, so the ticks from the previous
    ''' run of the command come back.
    ''' </summary>
    Public Shared tickedCats As String
    ''' <summary>
    ''' Built once, when the class is first used, from arData plus a fixed file name.
    ''' </summary>
    Public Shared definedExportsFile As String = arData & "definedexports.xlsx"

    ''' <summary>
    ''' Saved export definitions. main looks up a name with myContains before adding, removes an
    ''' entry when the user agrees to overwrite it, and appends each newly built definition.
    ''' </summary>
    Public Shared definedExports As List(Of impExpSetClass) = New List(Of impExpSetClass)
    ''' <summary>
    ''' Starts as an empty definition. While it reports isValid, the export button uses its
    ''' Parameters as the column list instead of reading the document. Each definition saved in main
    ''' becomes the new current one.
    ''' </summary>
    Public Shared currentExportSet As impExpSetClass = New impExpSetClass
    Public Shared expPars As List(Of String) = New List(Of String)
    Public Shared expCats As List(Of String) = New List(Of String)
    Public Shared expActive As Boolean = False

    ''' <summary>
    ''' The order of calls is fixed. app and myDocInit come first because everything later reads the
    ''' active document. main then runs the whole dialog loop, and transStop(True, False) closes the
    ''' transaction that main opened with transStart.
    ''' </summary>
    Public Overloads Function Execute(ByVal commandData As ExternalCommandData,
        ByRef message As String, ByVal elements As ElementSet) As Result _
        Implements IExternalCommand.Execute

        app = commandData.Application.Application
        myDocInit(commandData)
        Call timedLicenseCheck.regularCheckLicense()
        Call main()
        ' Runs after the dialog loop has ended, however it ended, and closes the "ImportExport"
        ' transaction.
        transStop(True, False)

    End Function
    ''' <summary>
    ''' Splits tickedCats on "/" and compares each part with Equals, so the match is exact and
    ''' case-sensitive. With "Doors/Walls", "Walls" returns True, but "walls" and "Wall" return
    ''' False. A category name that itself contains "/" is split in two and never matches.
    ''' </summary>
    Private Function checkedItem(str As String) As Boolean
        Dim ticked() As String = tickedCats.Split("/")
        For i As Integer = 0 To ticked.GetUpperBound(0)
            If str.Equals(ticked(i)) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Runs the dialog loop. Each OK re-reads every checkbox into the shared fields, rebuilds
    ''' tickedCats and then branches on sf.ActiveControl. The labels restart, validCats,
    ''' Writedefinitions, addinExportset and writeExport let the export branch skip steps, go back
    ''' to the dialog, or share the code that saves definitions and writes the file.
    ''' </summary>
    Sub main()
        ' Opened before the form is shown, so everything done in the dialog loop falls inside it.
        ' Execute closes it after main returns.
        Call transStart("ImportExport")
        Dim sf As New ImportExportAnythingForm
        ' An empty file box gets a default path built from arSaveTo and
        ' excelFileName("importAnything").
        If sf.tbFile.Text = "" Then
            sf.tbFile.Text = arSaveTo & excelFileName("importAnything")
        End If
        outFile = sf.tbFile.Text
        Dim types As IEnumerable(Of Type)
        ' Element classes that have no category, listed by class name. The chosen name is later
        ' passed back to exportTypes, which turns it into a class with getTypes.
        types = getAllTypesofNoCategory()

        For Each t As Type In types
            ' Only the class names go into the combo. The type export reads the combo's text back.
            sf.comboTypes.Items.Add(t.Name)
        Next

        ' Categories come from allCatsBindable. Null entries are skipped, and a category is
        ' pre-ticked when checkedItem finds it in tickedCats.
        Dim myCats As CategorySet = allCatsBindable(True, 4)
        For Each ctg As Category In myCats
            If Not ctg Is Nothing Then
                If checkedItem(ctg.Name) Then
                    sf.comboCat.Items.Add(ctg.Name, True)
                Else
                    sf.comboCat.Items.Add(ctg.Name, False)
                End If
            End If
        Next
        ' Declared outside the loop, so a table built before a jump to Writedefinitions is still
        ' there when writeExport writes it.
        Dim tabValues(,) As String = Nothing
' GoTo restart lands here and shows the same form instance again, so every control keeps the
' values the user last set.
restart:
        ' Any result other than OK ends the loop. The dialog returns OK for several buttons, so
        ' the branch below is chosen by the control that still had focus when it closed.
        While sf.ShowDialog() = DialogResult.OK
            cbType = sf.cbType.Checked
            cbHost = sf.cbHost.Checked
            cbHostType = sf.cbHostType.Checked
            cbRoom = sf.cbRoom.Checked
            cbCommon = sf.cbCommon.Checked
            outFile = sf.tbFile.Text

            ' Example: ticking Doors and Walls gives "Doors/Walls/", and trimEnd("/") leaves
            ' "Doors/Walls". With nothing ticked it ends as an empty string.
            tickedCats = ""
            For Each item In sf.comboCat.CheckedItems
                tickedCats += item & "/"
            Next
            tickedCats = tickedCats.trimEnd("/")

            ' The type export writes its table at once and never reaches the definition-saving
            ' code.
            If sf.ActiveControl.Equals(sf.cmdExportType) Then
                ' Tables every element of the class named in comboTypes. cbWriteOnly limits the
                ' columns to writable parameters, and cbNames drops the UniqueID column.
                Dim extypeVals(,) As String = exportTypes(sf.comboTypes.Text, sf.cbWriteOnly.Checked, sf.cbNames.Checked)
                ' With overwrite ticked, the longer ExcelWrite call is used. Otherwise the short
                ' form is used, passing only the file and the values.
                If sf.cbOverWrite.Checked Then
                    ExcelWrite(outFile, extypeVals, , True, False, False, , False, , True)
                Else
                    ExcelWrite(outFile, extypeVals)
                End If
            ElseIf sf.ActiveControl.Equals(sf.cmdExport) Then
                Dim allNames As String()
                allNames = Nothing
                Dim allMatchs As New List(Of String)
                Dim allItems As List(Of Element) = Nothing
                ' A local copy of the overwrite choice, cleared after the first write. In the
                ' per-category path only the first category overwrites, and later categories use
                ' the plain ExcelWrite call.
                Dim overWrite As Boolean = sf.cbOverWrite.Checked
                ' Set when the table has already been written before the jump to Writedefinitions,
                ' so writeExport does not write it a second time.
                Dim exportWritten As Boolean = False
                Dim allCats As New List(Of Category)

                ' When a valid saved definition is current, the warning and header-building steps
                ' are skipped. The ticked categories are collected and control jumps to validCats,
                ' where the definition's parameter list supplies the columns.
                If currentExportSet IsNot Nothing AndAlso currentExportSet.isValid Then
                    For Each item In sf.comboCat.CheckedItems
                        ' getCat turns each ticked name back into a Category.
                        Dim itemadd As Category = getCat(CStr(item))
                        allCats.Add(itemadd)
                    Next
                    ' With no categories ticked, the message is shown and the dialog comes back.
                    If allCats.Count >= 1 Then
                        GoTo validCats
                    End If
                    MsgBox("No Categories selected for export")
                    GoTo restart
                End If

                ' Asks for confirmation when several categories are ticked with neither Common
                ' Pars Only nor Separate Category Headers. Any answer other than Yes, including
                ' Cancel, shows the dialog again without exporting.
                If sf.comboCat.CheckedItems.Count > 1 And Not sf.cbCommon.Checked And Not sf.cbHeaders.Checked Then
                    If MsgBox("You have multiple categories selected and neither 'Common Pars Only' or 'Separate Category Headers' checked." & vbNewLine & _
                               "Are you sure you want to continue.",
                               vbYesNoCancel) <> MsgBoxResult.Yes Then
                        GoTo restart
                    End If
                End If
                ' Rebuilt from scratch so it carries nothing from an earlier pass.
                allCats = New List(Of Category)
                For Each item In sf.comboCat.CheckedItems
                    Dim itemadd As Category = getCat(CStr(item))
                    allCats.Add(itemadd)
                Next

                ' Checked again after rebuilding. An empty selection returns to the dialog.
                If allCats.Count < 1 Then
                    MsgBox("No Categories selected for export")
                    GoTo restart
                End If

                ' The second operand also requires cbHeaders, so this branch runs exactly when
                ' Separate Category Headers is ticked. Each category then gets its own header list
                ' and its own write.
                If sf.cbHeaders.Checked OrElse (Not sf.cbCommon.Checked AndAlso sf.cbHeaders.Checked And Not sf.cbPickPar.Checked) Then
                    ' allMatchs collects the ticked names for a definition saved afterwards.
                    For Each item In sf.comboCat.CheckedItems
                        Dim itemCat As Category = getCat(CStr(item))
                        allCats.Add(itemCat)
                        allMatchs.Add(CStr(item))
                        If sf.cbHeaders.Checked Then
                            Dim cats As New List(Of Category)
                            cats.Add(itemCat)
                            ' Cleared for each category, so getCatPars gathers only this
                            ' category's elements. The same list is passed to tableParVals, so the
                            ' values come from exactly the elements the headers were built from.
                            allItems = Nothing
                            ' A one-category list makes getCatPars take only its first-category
                            ' path, whatever Common Pars Only is set to.
                            allNames = getCatPars(cats, sf.cbCommon.Checked, sf.cbWriteOnly.Checked, sf.rbIns.Checked, sf.cbNames.Checked, sf.cbPickElements.Checked, allItems)

                            If Not allNames Is Nothing Then
                                If sf.cbPickPar.Checked Then
                                    Dim x As Integer = 0
                                    Dim xlsxsheet As Boolean = True
                                    ' The offset passed to parsSelect is 1 when the list starts
                                    ' with UniqueID, 3 when it starts with Category, and 0
                                    ' otherwise.
                                    If allNames(0) = "UniqueID" Then x = 1
                                    If allNames(0) = "Category" Then x = 3
                                    allNames = parsSelect(allNames, xlsxsheet, x, False, "|", "impExp")
                                    ' Cancelling the parameter picker abandons the remaining
                                    ' categories and shows the dialog again. Categories already
                                    ' written stay in the file.
                                    If allNames Is Nothing Then GoTo restart
                                End If
                                If sf.rbIns.Checked Then
                                    tabValues = tableParVals(cats, sf.cbWriteOnly.Checked, sf.rbIns.Checked, sf.cbNames.Checked, allNames, , , , , , , , , allItems)
                                Else
                                    tabValues = tableParVals(cats, sf.cbWriteOnly.Checked, sf.rbIns.Checked, sf.cbNames.Checked, allNames, , , , , , , , , allItems)
                                End If
                                ' The first category overwrites when overwrite is ticked.
                                ' overWrite is then cleared, so the following categories go
                                ' through the plain ExcelWrite call.
                                If overWrite Then
                                    ExcelWrite(outFile, tabValues, allNames, True, False, False, , False, , True)
                                    overWrite = False
                                Else
                                    ExcelWrite(outFile, tabValues, allNames)
                                End If
                            End If
                        End If
                    Next
                    ' Going on to Writedefinitions saves the definition. writeExport then skips
                    ' the table, as each category has already been written.
                    If Not sf.cbSaveExport.Checked Then
                        Continue While
                    End If
                    exportWritten = True
                    GoTo Writedefinitions
                End If

                ' Single-table path: one header list for all ticked categories together, combined
                ' by getCatPars according to Common Pars Only.
                allNames = getCatPars(allCats, sf.cbCommon.Checked, sf.cbWriteOnly.Checked, sf.rbIns.Checked, sf.cbNames.Checked, sf.cbPickElements.Checked, allItems)
                If Not allNames Is Nothing Then
                    ' Through myAddValue, adds UniqueID and Category when the first and fourth
                    ' entries are not already those names.
                    If Not allNames(0) = "UniqueID" Then allNames.myAddValue("UniqueID")
                    If Not allNames(3) = "Category" Then allNames.myAddValue("Category", , False, 3)
                End If

                ' Uses the same picker offsets as the per-category path.
                If sf.cbPickPar.Checked Then
                    Dim x As Integer = 0
                    Dim xlsxsheet As Boolean = True
                    If allNames(0) = "UniqueID" Then x = 1
                    If allNames(0) = "Category" Then x = 3
                    allNames = parsSelect(allNames, xlsxsheet, x, False, "|", "impExp")
                    ' Cancelling the picker shows the dialog again without writing anything.
                    If allNames Is Nothing Then Continue While
                End If

                ' Names of the non-null categories, kept for a definition saved below.
                allMatchs.Clear()
                For Each itm As Category In allCats
                    If Not itm Is Nothing Then
                        allMatchs.Add(itm.Name)
                    End If
                Next

                ' allItems holds elements only when Pick Elements was ticked. In that case
                ' tableParVals tables those picked elements instead of collecting the categories
                ' again.
                If sf.rbIns.Checked Then
                    tabValues = tableParVals(allCats, sf.cbWriteOnly.Checked, sf.rbIns.Checked, sf.cbNames.Checked, allNames, , , , , , , , , allItems)
                Else
                    tabValues = tableParVals(allCats, sf.cbWriteOnly.Checked, sf.rbIns.Checked, sf.cbNames.Checked, allNames, , , , , , , , , allItems)
                End If
                ' Same overwrite-then-append handling as the per-category path, with a single
                ' write here.
                If overWrite Then
                    ExcelWrite(outFile, tabValues, allNames, True, False, False, , False, , True)
                    overWrite = False
                Else
                    ExcelWrite(outFile, tabValues, allNames)
                End If
                ' Without Save Export the pass ends here and the dialog is shown again.
                If Not sf.cbSaveExport.Checked Then
                    Continue While
                End If
                ' Reaching Writedefinitions also leads to writeExport, which skips the table
                ' already written.
                exportWritten = True
                GoTo Writedefinitions
' Reached only by the jump from the saved-definition check above.
validCats:
                Call getCatFamilyTypes(allCats, True, False, True, False)
                If sf.cbHeaders.Checked AndAlso currentExportSet Is Nothing Then
                    If sf.cbSaveExport.Checked Then
                        GoTo Writedefinitions
                    End If
                    Continue While
                End If
                ' A valid definition's parameter list becomes the header list unchanged. Otherwise
                ' the headers are rebuilt from the categories and can be narrowed with the picker.
                If currentExportSet IsNot Nothing AndAlso currentExportSet.isValid Then
                    allNames = currentExportSet.Parameters.ToArray
                ElseIf allCats.Count > 0 Then
                    ' Same header building as the single-table path, but Nothing here simply shows
                    ' the dialog again.
                    allNames = getCatPars(allCats, sf.cbCommon.Checked, sf.cbWriteOnly.Checked, sf.rbIns.Checked, sf.cbNames.Checked, sf.cbPickElements.Checked, allItems)
                    If allNames Is Nothing Then Continue While
                    If sf.cbPickPar.Checked Then
                        Dim x As Integer = 0
                        Dim xlsxsheet As Boolean = True
                        If allNames(0) = "UniqueID" Then x = 1
                        If allNames(0) = "Category" Then x = 3
                        allNames = parsSelect(allNames, xlsxsheet, x, False, "|", "impExp")
                        If allNames Is Nothing Then Continue While
                    End If
                Else
                    MsgBox("Must select at least one category.")
                    Continue While
                End If

                ' tableParVals, and therefore getCatPars, returns Nothing when a category yields
                ' no elements, so an empty category ends up here.
                If allNames Is Nothing Then
                    MsgBox("Unable to find parameters matching your criteria." & vbCrLf & "Check that there is a least 1 item of each selected category.")
                    Continue While
                End If
                ' Unless the names-only option is on, UniqueID is forced into the first column,
                ' because importMulti updates elements only from a table whose header row starts
                ' with UniqueID.
                If Not sf.cbNames.Checked AndAlso Not allNames(0).Equals("UniqueID") Then
                    Dim parList As List(Of String) = allNames.ToList
                    parList.Insert(0, "UniqueID")
                    allNames = parList.ToArray
                End If
                ' The Pick Elements flag is passed here too, so tableParVals can show its picker
                ' when allItems is still empty.
                If sf.rbIns.Checked Then
                    tabValues = tableParVals(allCats, sf.cbWriteOnly.Checked, sf.rbIns.Checked, sf.cbNames.Checked, allNames, , , , , , , , sf.cbPickElements.Checked, allItems)
                Else
                    tabValues = tableParVals(allCats, sf.cbWriteOnly.Checked, sf.rbIns.Checked, sf.cbNames.Checked, allNames, , , , , , , , sf.cbPickElements.Checked, allItems)
                End If
' Saves a definition when Save Export is ticked and none is current, or when the form reports an
' updated definition that has a name. Both export paths that already wrote their table and the
' validCats path arrive here.
Writedefinitions:
                'save current list and definition
                If (sf.cbSaveExport.Checked AndAlso currentExportSet Is Nothing) Or (ImportExportAnythingForm.updatedDefinition And Not String.IsNullOrWhiteSpace(ImportExportAnythingForm.definitionName)) Then
                    Dim savereply As DialogResult = DialogResult.Abort
                    ' Used only to produce a default name through BuildName. The definition
                    ' actually stored is built at addinExportset.
                    Dim myExportSet As New impExpSetClass
                    myExportSet.UseNames = sf.cbNames.Checked
                    myExportSet.UseTypes = sf.rbType.Checked
                    myExportSet.Parameters = allNames.ToList
                    myExportSet.Categories = allMatchs
                    ' Names offered in the name drop-down: the built name and, when updating, the
                    ' existing definition name. When updating, the existing name also becomes the
                    ' proposed default.
                    Dim savedNames1 As New List(Of String)
                    Dim name As String = myExportSet.BuildName
                    savedNames1.Add(name)

                    If ImportExportAnythingForm.updatedDefinition AndAlso Not String.IsNullOrWhiteSpace(ImportExportAnythingForm.definitionName) Then
                        name = ImportExportAnythingForm.definitionName
                        savedNames1.Add(name)
                    End If
                    Dim setName As String
                    ' Repeats until a free name is given or an overwrite is accepted. Declining
                    ' the overwrite proposes the typed name with "-Alt1" added. "Doors" declined
                    ' gives "Doors-Alt1", and declining that gives "Doors-Alt1-Alt1".
                    Do
                        setName = ""
                        If ImportExportAnythingForm.updatedDefinition Then
                            setName = getUserInputDropDown("Update definition", "Name for updated definition", name, savereply, , , , savedNames1)
                        Else
                            setName = getUserInputDropDown("Export definition name", "Export definition Name", name, savereply, , , , savedNames1)
                        End If
                        ' Cancelling the name prompt skips saving but still goes on to
                        ' writeExport, so the table is written if it has not been already.
                        If savereply <> DialogResult.OK Then
                            GoTo writeExport
                        End If
                        If Not definedExports.myContains(setName) Then
                            Exit Do
                        End If
                        ' Accepting removes the old name from the combo and the first list entry
                        ' with that exact Name, then jumps straight to building the replacement.
                        If MsgBox("This name is already in use. Do you wish to overwrite?", vbYesNo) = MsgBoxResult.Yes Then
                            sf.comboSavedExports.Items.Remove(setName)
                            For i As Integer = 0 To definedExports.Count - 1
                                If definedExports.Item(i).Name = setName Then
                                    definedExports.RemoveAt(i)
                                    GoTo addinExportset
                                End If
                            Next
                            ' Reached when myContains matched but no entry has an equal Name. The
                            ' new definition is still added.
                            Exit Do
                        End If
                        name = setName & "-Alt1"
                    Loop
addinExportset:
                    ' The stored definition takes its file name, names and types options, header
                    ' list and category names from the current form state and this pass's results.
                    Dim newExportSet As New impExpSetClass
                    newExportSet.Name = setName
                    newExportSet.FileName = sf.tbFile.Text
                    newExportSet.UseNames = sf.cbNames.Checked
                    newExportSet.UseTypes = sf.rbType.Checked
                    newExportSet.Parameters = allNames.ToList
                    newExportSet.Categories = allMatchs

                    ' Recreated if it was set to Nothing elsewhere, so the Add below has a list to
                    ' go into.
                    If definedExports Is Nothing Then
                        definedExports = New List(Of impExpSetClass)
                    End If
                    definedExports.Add(newExportSet)
                    ' The new definition becomes current, so later export passes in this run use
                    ' its parameter list through the validCats path.
                    currentExportSet = newExportSet
                    ' The new name is added to the saved-exports combo and selected there.
                    sf.comboSavedExports.Items.Add(setName)
                    sf.comboSavedExports.Text = setName
                End If
writeExport:
                ' Skips the write when the table was already written before the jump to
                ' Writedefinitions.
                If exportWritten Then Continue While
                ' Reads the form's overwrite tick directly, not the local overWrite flag.
                If sf.cbOverWrite.Checked Then
                    ExcelWrite(outFile, tabValues, allNames, True, False, False, , False, , True)
                Else
                    ExcelWrite(outFile, tabValues, allNames)
                End If
            Else
                ' Any control other than the three buttons ends the loop, and the form is disposed
                ' below.
                If Not sf.ActiveControl.Equals(sf.cmdImport) Then
                    Exit While
                End If
                ' The import runs only when the file in the file box exists. Otherwise the message
                ' is shown and the dialog comes back.
                If Not File.Exists(outFile) Then
                    MsgBox(wrap(outFile) & " does not exist. Please rectify.")
                Else
                    ' importMulti runs between its own transStart and transStop(False, False)
                    ' pair, inside this pass's OK handling.
                    Call transStart("ZentaDex")
                    importMulti(sf.cbNull.Checked)
                    Call transStop(False, False)
                End If
            End If
        End While
        ' Disposed only after the loop ends, because every pass reuses the same instance.
        sf.Dispose()

    End Sub


    ''' <summary>
    ''' Builds one header list for a set of categories. Each category is tabled on its own with
    ''' parsOnly True, so tableParVals returns only header names, and commonStringVals folds each
    ''' list into cumcommon. The first category, and every category when common is False, passes
    ''' True as the third argument. Later categories with common set pass without it. An empty
    ''' category list returns Nothing.
    ''' </summary>
    Public Shared Function getCatPars(ByVal categoryList As IList(Of Autodesk.Revit.DB.Category), _
                                      Optional ByVal common As Boolean = True, _
                                      Optional ByVal cbWriteOnly As Boolean = False, _
                                      Optional ByVal rbIns As Boolean = True, _
                                      Optional ByVal cbNames As Boolean = False, _
                                      Optional pickTypes As Boolean = False,
                                      Optional ByRef items As List(Of Element) = Nothing) As String()

        If categoryList.Count > 0 Then
            Dim firstTime As Boolean = True
            Dim cumcommon() As String = Nothing
            For Each category As Category In categoryList
                Dim tabParValues() As String
                Dim itemCat As List(Of Category) = New List(Of Category)
                itemCat.Add(category)
                Dim x As List(Of Element) = Nothing
                ' x receives the elements tableParVals used for this category. With pickTypes,
                ' these are the picked elements.
                tabParValues = tableParVals(itemCat, cbWriteOnly, rbIns, cbNames, , True, , , , , common, , pickTypes, x)
                If Not firstTime And common Then
                    cumcommon = commonStringVals(tabParValues, cumcommon)
                Else
                    cumcommon = commonStringVals(tabParValues, cumcommon, True)
                End If
                ' Picked elements from every category are appended to items. The caller hands that
                ' list to tableParVals, so the value table covers the same picks. Without
                ' pickTypes, items is left unchanged.
                If Not x Is Nothing And pickTypes Then
                    If items Is Nothing Then items = New List(Of Element)
                    For Each xx As Element In x
                        items.Add(xx)
                    Next
                End If
                firstTime = False
            Next
            Return cumcommon
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Collects the element types of each non-null category, keyed "FamilyName - TypeName" and
    ''' ordered by key. A repeated key keeps the first type found. An empty category list returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function getCatFamilyTypes(ByVal categoryList As IList(Of Category), _
                                      Optional ByVal common As Boolean = True, _
                                      Optional ByVal cbWriteOnly As Boolean = False, _
                                      Optional ByVal rbIns As Boolean = True, _
                                      Optional ByVal cbNames As Boolean = False) As SortedList(Of String, Element)
        'gets a sorted list of all family types with heirachy "family type" as key and the Type as the element in the list
        Dim allTypes As New SortedList(Of String, Element)
        If categoryList.Count > 0 Then
            For Each category As Category In categoryList
                If Not category Is Nothing Then
                    ' The category's types come from
                    ' collectorsAR.collectionOfTypesByBuiltInCategory, and the For Each casts each
                    ' one to ElementType.
                    Dim tabItems As List(Of Element) = collectorsAR.collectionOfTypesByBuiltInCategory(collectorsAR.collectorElemInModel, category.Id.IntegerValue)
                    For Each item As ElementType In tabItems
                        Dim k As String = item.myGetFamilyName & " - " & item.Name
                        If Not allTypes.ContainsKey(k) Then
                            allTypes.Add(item.myGetFamilyName & " - " & item.Name, item)
                        Else
                            Debug.Print("hi")
                        End If
                    Next
                End If
            Next
            Return allTypes
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns the first element of the class named by tType whose Name equals tName exactly, case
    ''' included. An empty or missing class name, or no match, gives Nothing.
    ''' </summary>
    Public Shared Function getmyType(tType As String, tName As String) As ElementType
        'returns the type of item with name tName, returns nothing if name not found
        If tType Is Nothing Or tType = "" Then Return Nothing
        Dim d As New FilteredElementCollector(MYactiveDoc.doc)
        Dim t As System.Type = getTypes(tType)
        Dim els As List(Of Element) = d.OfClass(t).ToElements

        For Each e As Element In els
            If e.Name.Equals(tName) Then
                Return e
            End If
        Next
        Return Nothing
    End Function



    ''' <summary>
    ''' Tables several element classes by calling the single-name overload for each and joining the
    ''' results in list order with combineArrays. An empty list returns Nothing.
    ''' </summary>
    Public Shared Function exportTypes(types As List(Of String), _
                                Optional writeableonly As Boolean = False, _
                                Optional useNames As Boolean = False, _
                                Optional parsOnly As Boolean = False, _
                                Optional pars As String() = Nothing)
        Dim myStr(,) As String

        For Each typen As String In types
            Dim s As String(,) = exportTypes(typen, writeableonly, useNames, parsOnly, pars)
            If myStr Is Nothing Then
                myStr = s
            Else
                myStr = combineArrays(myStr, s)
            End If
        Next

        Return myStr

    End Function

    ''' <summary>
    ''' Tables every element of one class. Each element gets a value row, preceded by a header row
    ''' whenever its column list differs from the previous element's. Elements are first sorted with
    ''' CompareStrings: by style type for DimensionType, by name for the text and line-and-text
    ''' classes, and by runtime class name otherwise. parsOnly returns only the first element's
    ''' column list.
    ''' </summary>
    Public Shared Function exportTypes(typename As String, _
                               Optional writeableonly As Boolean = False, _
                               Optional useNames As Boolean = False, _
                               Optional parsOnly As Boolean = False, _
                               Optional pars As String() = Nothing)

        'parsOnly then returns pars list
        'if pars is present uses pars and exports those values

        If typename Is Nothing Or typename = "" Then Return Nothing
        Dim d As New FilteredElementCollector(MYactiveDoc.doc)
        Dim allTypes As List(Of Element)
        Dim t As System.Type = getTypes(typename)
        Dim cols As String
        Dim OutStr(,) As String
        Dim l1 As Integer
        Dim l2 As Integer
        Dim OldL As String
        Dim L As String

        ' Each named class gets its own collector and sort key. Names not listed use the class
        ' that getTypes returned. StructuralConnectionType is matched with Contains rather than
        ' Equals.
        If typename = "DimensionType" Then
            allTypes = d.OfClass(GetType(DimensionType)).ToElements
            Dim sortedList As New List(Of DimensionType)
            For Each T1 As DimensionType In allTypes
                sortedList.Add(T1)
            Next
            ' The sorted sequence is copied back into allTypes, so the loop below sees the
            ' elements in sorted order.
            Dim SortedElements As IEnumerable(Of DimensionType) = sortedList.OrderBy(Function(a) a.StyleType.ToString(), New CompareStrings)

            allTypes.Clear()
            For Each element In SortedElements
                allTypes.Add(element)
            Next
        ElseIf typename.Equals("LineAndTextAttrSymbol") Then
            allTypes = d.OfClass(GetType(LineAndTextAttrSymbol)).ToElements
            Dim sortedList As New List(Of LineAndTextAttrSymbol)
            For Each T1 As LineAndTextAttrSymbol In allTypes
                sortedList.Add(T1)
            Next
            Dim SortedElements As IEnumerable(Of LineAndTextAttrSymbol) = sortedList.OrderBy(Function(a) a.Name.ToString(), New CompareStrings)

            allTypes.Clear()
            For Each element In SortedElements
                allTypes.Add(element)
            Next
        ElseIf typename.Equals("TextElementType") Then
            allTypes = d.OfClass(GetType(TextElementType)).ToElements

            Dim sortedList As New List(Of TextElementType)
            For Each T1 As TextElementType In allTypes
                sortedList.Add(T1)
            Next
            Dim SortedElements As IEnumerable(Of TextElementType) = sortedList.OrderBy(Function(a) a.Name.ToString(), New CompareStrings)

            allTypes.Clear()
            For Each element In SortedElements
                allTypes.Add(element)
            Next
        ElseIf typename.Equals("TextNoteType") Then
            allTypes = d.OfClass(GetType(TextNoteType)).ToElements

            Dim sortedList As New List(Of TextNoteType)
            For Each T1 As TextNoteType In allTypes
                sortedList.Add(T1)
            Next
            Dim SortedElements As IEnumerable(Of TextNoteType) = sortedList.OrderBy(Function(a) a.Name.ToString(), New CompareStrings)

            allTypes.Clear()
            For Each element In SortedElements
                allTypes.Add(element)
            Next
        ElseIf typename.Equals("ElementType") Then
            allTypes = d.OfClass(GetType(ElementType)).ToElements

            Dim sortedList As New List(Of ElementType)
            For Each T1 As ElementType In allTypes
                sortedList.Add(T1)
            Next
            Dim SortedElements As IEnumerable(Of ElementType) = sortedList.OrderBy(Function(a) a.GetType.Name.ToString(), New CompareStrings)

            allTypes.Clear()
            For Each element In SortedElements
                allTypes.Add(element)
            Next
        ElseIf typename.Equals("MEPBuildingConstruction") Then
            allTypes = d.OfClass(GetType(Mechanical.MEPBuildingConstruction)).ToElements

            Dim sortedList As New List(Of Mechanical.MEPBuildingConstruction)
            For Each T1 As Mechanical.MEPBuildingConstruction In allTypes
                sortedList.Add(T1)
            Next
            Dim SortedElements As IEnumerable(Of Mechanical.MEPBuildingConstruction) = sortedList.OrderBy(Function(a) a.GetType.Name.ToString(), New CompareStrings)

            allTypes.Clear()
            For Each element In SortedElements
                allTypes.Add(element)
            Next
        ElseIf typename.Contains("StructuralConnectionType") Then
            allTypes = d.OfClass(GetType(Autodesk.Revit.DB.Structure.StructuralConnectionType)).ToElements

            Dim sortedList As New List(Of Autodesk.Revit.DB.Structure.StructuralConnectionType)
            For Each T1 As Autodesk.Revit.DB.Structure.StructuralConnectionType In allTypes
                sortedList.Add(T1)
            Next
            Dim SortedElements As IEnumerable(Of Autodesk.Revit.DB.Structure.StructuralConnectionType) = sortedList.OrderBy(Function(a) a.GetType.Name.ToString(), New CompareStrings)

            allTypes.Clear()
            For Each element In SortedElements
                allTypes.Add(element)
            Next
        Else
            allTypes = d.OfClass(t).ToElements

            Dim sortedList As New List(Of Element)
            For Each T1 As Element In allTypes
                sortedList.Add(T1)
            Next
            Dim SortedElements As IEnumerable(Of Element) = sortedList.OrderBy(Function(a) a.GetType.Name.ToString(), New CompareStrings)

            allTypes.Clear()
            For Each element In SortedElements
                allTypes.Add(element)
            Next
        End If
        ' No elements of the class: the log records it and Nothing is returned.
        If allTypes.Count = 0 Then
            writelog("No items found for " & typename)
            Return Nothing
        End If

        ' Without a supplied list, the columns come from the first element's parameters with
        ' quotes removed. They are prefixed with "Type,Name," and, unless useNames is set, with
        ' "UniqueID" before that.
        If pars Is Nothing Then
            cols = ListPars(allTypes(0).Parameters, MustBeWritable:=writeableonly).replace(Chr(34), "")
            If useNames Then
                cols = "Type,Name," & cols
            Else
                cols = "UniqueID,Type,Name," & cols
            End If
            pars = cols.Replace("""", "").Split(",")
            If parsOnly Then Return pars
        End If

        ' An upper bound of Count*2 leaves room for a header row plus a value row per element in
        ' the worst case. Example: with three elements where the third has different parameters,
        ' rows go header, v1, v2, header, v3, using 5 of the 7 rows. Unused rows stay "".
        ReDim OutStr(allTypes.Count * 2, pars.GetUpperBound(0))

        ' Every cell starts as "", so unused rows and columns are written as empty text.
        For l1 = 0 To OutStr.GetUpperBound(0)
            For l2 = 0 To OutStr.GetUpperBound(1)
                OutStr(l1, l2) = ""
            Next
        Next

        l1 = 0
        l2 = 0
        OldL = ""
        L = ""

        ' In the loop below, pars is replaced by each element's own column list whenever that list
        ' changes. A supplied list therefore sets only the starting column count.
        Dim progforms As ProgressForm = Utils.progressBar(allTypes.Count, "Exporting Type Parameters")
        cols = ""
        For Each et As Element In allTypes
            progforms.label.Text = et.Name.ToString
            progforms.pBar.PerformStep()
            cols = ListPars(et.Parameters, MustBeWritable:=writeableonly).Replace(Chr(34), "")
            Dim f As String = ""

            ' Family types get an extra "Family" column after Name.
            If et.GetType.Name = "FamilySymbol" Then
                f = "Family,"
            End If

            If useNames Then
                L = "Type,Name," & f & cols
            Else
                L = "UniqueID,Type,Name," & f & cols
            End If

            ' A changed list writes a new header row. Columns only grow, through ReDim Preserve on
            ' the last dimension, the only dimension VB lets Preserve resize.
            If Not L = OldL Then
                pars = L.Split(",")
                If pars.GetUpperBound(0) > OutStr.GetUpperBound(1) Then
                    ReDim Preserve OutStr(OutStr.GetUpperBound(0), pars.GetUpperBound(0))
                End If
                For i = 0 To pars.GetUpperBound(0)
                    OutStr(l1, i) = pars(i)
                Next
                l1 += 1
                OldL = L
            End If
            For k = 0 To pars.GetUpperBound(0)
                ' Each cell is read through GetSetParVal with the column name. Of the optional
                ' arguments, only the last one passed is set.
                OutStr(l1, k) = GetSetParVal(et, pars(k), , , , , , , , , True)
            Next
            l2 += 1
            l1 += 1
            ' With authlevel below 3, the loop stops once l2 exceeds 4, after the fifth element,
            ' and returns the rows written so far.
            If authlevel < 3 And l2 > 4 Then
                progforms.Dispose()
                Exit For
            Else
                ' DoEvents lets the progress form set the shared Abort flag. When it is set, the
                ' flag is cleared, the log records it and Nothing is returned.
                Application.DoEvents()
                If Abort Then
                    progforms.Dispose()
                    exportTypes = Nothing
                    writelog("Aborted exporting of type parameters")
                    Abort = False
                    Exit Function
                End If
            End If
        Next
        progforms.Dispose()
        Return OutStr
    End Function
    ''' <summary>
    ''' Follows the same collect, pick, header and value steps as tableParVals, with these
    ''' differences. useNames is not forced off for instances, and there is no allHostPars,
    ''' firstItem or linked-document handling. HostObject headers are set only when cbType is
    ''' ticked, and no TextNote or "Count,Marks" headers are added. Picked filter entries are
    ''' appended once per matching element, and inOutItems receives the picked list itself rather
    ''' than a copy.
    ''' </summary>
    Public Shared Function tableParValsExtra(ByVal cats As List(Of Category), _
                                 ByVal writeableonly As Boolean,
                                 Optional byInstance As Boolean = True, _
                                 Optional useNames As Boolean = False, _
                                 Optional ByVal pars As String() = Nothing, _
                                 Optional ByVal parsOnly As Boolean = False, _
                                 Optional ByVal exiVals As String(,) = Nothing, _
                                 Optional ByVal staticAndRev As Boolean = False, _
                                 Optional ByVal projectInfo As Boolean = False, _
                                 Optional ByVal joinStr As String = ":",
                                 Optional ByVal commonParsOnly As Boolean = True,
                                 Optional ByVal filterRule As String = Nothing,
                                 Optional ByVal pickTypes As Boolean = False,
                                 Optional ByRef inOutItems As List(Of Element) = Nothing,
                                 Optional ByRef filterByPick As String = Nothing,
                                 Optional extraFams As Boolean = True
                                 )
        'passed exivals are UID, values in colsequence, UID
        'if sticky static and/or rev selected then the exivals array should contain the original (could be earlier) static/revdate snapshot for any previously sticky exports
        'a subsequent export will then use this val (if exists) rather than current when sticky static/rev options checked.

        If cats Is Nothing And inOutItems Is Nothing Then Return Nothing

        Dim items As IList(Of Element) = New List(Of Element)

        ' Supplied elements replace category collection and turn pickTypes off.
        If Not inOutItems Is Nothing Then
            items = inOutItems
            pickTypes = False
        Else
            For Each icat As Category In cats
                If Not icat Is Nothing Then
                    Dim allitems As List(Of Element)
                    Dim iFam As New FilteredElementCollector(MYactiveDoc.doc)
                    If byInstance Then
                        allitems = iFam.OfCategory(icat.Id.IntegerValue).WhereElementIsNotElementType.ToElements()
                    Else
                        allitems = iFam.OfCategory(icat.Id.IntegerValue).WhereElementIsElementType.ToElements()
                    End If
                    For Each item As Element In allitems
                        items.Add(item)
                    Next
                End If
            Next
        End If

        ' No elements means no table: Nothing is returned before any progress form exists.
        If items.Count = 0 Then Return Nothing

        Dim AddtlList() As String = {"Family", "Category", "Level", "Count",
                                     "Room", "RoomNumber", "FromRoom", "ToRoom",
                                     "FacingFlipped", "HandFlipped",
                                     "DesignOption",
                                     "Location", "Rotation", "Axis",
                                     "Mirrored", "ID"}
        Dim pStep As Integer = 0
        Dim formsT As ProgressForm = Utils.progressBar(items.Count, "Tabling Parameters")

        ' filterString holds one "Family{Type{ID}" entry per distinct type: the instance's type
        ' for instances, the element itself for types.
        If pickTypes Then
            Dim filterString As String = ""
            Dim types As New List(Of Integer)
            For Each itm As Element In items
                If byInstance Then
                    Dim t As ElementId = itm.GetTypeId

                    If Not t.Equals(ElementId.InvalidElementId) Then
                        If Not types.Contains(t.IntegerValue) Then
                            types.Add(t.IntegerValue)
                            Dim eType As Element = myGetElement(t)
                            filterString = filterString & eType.myGetFamilyName & "{" & eType.Name & "{" & eType.Id.IntegerValue & "}"
                        End If
                    End If
                Else
                    Dim t As ElementId = itm.Id

                    If Not t.Equals(ElementId.InvalidElementId) Then
                        If Not types.Contains(t.IntegerValue) Then
                            types.Add(t.IntegerValue)
                            filterString = filterString & itm.myGetFamilyName & "{" & itm.Name & "{" & itm.Id.IntegerValue & "}"
                        End If
                    End If
                End If
            Next
            Dim recTypes As String = advancedErrorlogbox(filterString,
                             "Select items to export details for",
                             "Export",
                             "{", "}", "Family{Type{ID",
                             True,
                             "IMPORT EXPORT ANYTHING",
                             True, 1.0R, 1, 0, Nothing, False, True, Nothing,
                             True, True, True, "", False, False, Nothing, False, Nothing, False)
            If recTypes = "2" Then Return Nothing
            ' stringToArray splits the reply on "}" into rows and on "{" into columns, so column 2
            ' holds the ID of each picked entry.
            Dim a(,) As String = stringToArray(recTypes, False, "}", "{", -1, -1)

            Dim tempItems As New List(Of Element)

            If byInstance Then
                For i = 0 To a.GetUpperBound(0)
                    For Each itm As Element In items
                        Dim eType As Integer = itm.GetTypeId.IntegerValue
                        If eType.ToString.Equals(a(i, 2)) Then
                            tempItems.Add(itm)
                            ' Every instance whose type ID matches adds an entry, so a type with
                            ' several instances repeats its entry in filterByPick.
                            filterByPick &= "((Family\=\" & itm.myGetFamilyName.myWrap("""") & "&Name\=\" & itm.Name.myWrap("""") & "))|"
                        End If
                    Next
                Next
                items = tempItems
                filterByPick = filterByPick.trimEnd("|")
            Else
                items.Clear()
                Dim count As Integer = a.GetUpperBound(0)
                For i = 0 To count
                    Dim newItem As Element = MYactiveDoc.doc.GetElement(New ElementId(CInt(a(i, 2))))
                    items.Add(newItem)
                    filterByPick &= "((Family\=\" & newItem.myGetFamilyName.myWrap("""") & "&Name\=\" & newItem.Name.myWrap("""") & "))|"
                Next
                filterByPick = filterByPick.trimEnd("|")
            End If

            If items.Count = 0 Then
                MsgBox("No items selected. Nothing to export.")
                formsT.Dispose()
                Return Nothing
            Else
                ' The picked list itself is handed back, so later changes to items also show in
                ' the caller's list.
                inOutItems = items
            End If
        End If

        If pars Is Nothing Then
            Dim cat1 As Boolean = True
            Dim allParsTemp As SortedSet(Of Parameter) = New SortedSet(Of Parameter)(New parComparer)
            Dim allNames() As String = Nothing
            Dim allIds As New List(Of ElementId)
            ' Types already seen are skipped, so the instances of one type contribute their
            ' parameters only once.
            For Each item As Element In items
                If Not item Is Nothing Then
                    If Not item.GetTypeId = ElementId.InvalidElementId Then
                        If allIds.Contains(item.GetTypeId) Then Continue For
                        allIds.Add(item.GetTypeId)
                    Else
                        Dim itype As ElementType = TryCast(item, ElementType)
                        If Not itype Is Nothing Then
                            If allIds.Contains(itype.Id) Then Continue For
                            allIds.Add(itype.Id)

                        End If
                    End If
                End If
                ' commonParSetVals gets True for the first element, and for every element when
                ' commonParsOnly is False. When commonParsOnly is True, later elements pass False.
                If Not cat1 And commonParsOnly Then
                    allParsTemp = commonParSetVals(item.Parameters, allParsTemp, False, writeableonly)
                Else
                    allParsTemp = commonParSetVals(item.Parameters, allParsTemp, True, writeableonly)
                End If
                cat1 = False
            Next
            Dim uid As String = ""
            Dim heads As String = ""
            Dim allids1 As IList(Of ElementId) = New List(Of ElementId)
            cat1 = True
            For Each item As Element In items
                If useNames Then
                    If item.GetType.Name.Equals("FamilySymbol") Then
                        heads = "Category,Family,Type Name,"
                    Else
                        heads = "Category,Type,Type Name,"
                    End If
                Else
                    Dim itemTypeName As String = item.GetType.Name
                    If itemTypeName.Equals("FamilyInstance") Or itemTypeName.Equals("AnnotationSymbol") Then
                        Dim a As FamilyInstance = CType(item, FamilyInstance)
                        uid = ""
                        If allids1.Contains(a.Symbol.Id) Then Continue For
                        allids1.Add(a.Symbol.Id)
                        For i = 0 To AddtlList.Count - 1
                            uid &= AddtlList(i) & ","
                        Next
                        If cbType Then
                            Dim temp As String = ",Name," & ListPars(a.Symbol.Parameters, MustBeWritable:=writeableonly).ToString
                            uid &= trimEnd(temp.Replace(",", ",Type:").Replace(Chr(34), ""), ",Type:").TrimStart(",")
                        End If
                        If Not a.Host Is Nothing And (cbHost Or cbHostType) Then
                            If cbHost Then
                                Dim temp As String = "," & ListPars(a.Host.Parameters, , , , writeableonly, a.Host).ToString
                                uid &= trimEnd(temp.Replace(",", ",Host:").Replace(Chr(34), ""), ",Host:")
                            End If
                            If cbHostType Then
                                Dim hostObj As HostObject = TryCast(a.Host, HostObject)
                                If hostObj IsNot Nothing Then
                                    Dim temp As String = "," & ListPars(MYactiveDoc.doc.GetElement(hostObj.GetTypeId).Parameters, , , , writeableonly, MYactiveDoc.doc.GetElement(hostObj.GetTypeId)).ToString
                                    uid &= trimEnd(temp.Replace(",", ",HostType:").Replace(Chr(34), ""), ",HostType:")
                                End If
                            End If
                        End If
                        If cbRoom Then
                            Dim r As Architecture.Room
                            r = myGetRoom(CType(item, FamilyInstance), roomType.Room)
                            If r Is Nothing Then
                                For j = 1 To items.Count - 1
                                    Dim itm As Element = items(j)
                                    If itm.GetType.Name.Equals("FamilyInstance") Then
                                        Dim i As FamilyInstance = CType(itm, FamilyInstance)
                                        r = myGetRoom(i, roomType.Room)
                                        If Not r Is Nothing Then
                                            Dim temp As String = "," & ListPars(r.Parameters, , , , writeableonly, r).ToString()
                                            uid &= trimEnd(temp.Replace(",", ",Room:").Replace(Chr(34), ""), ",Room:")
                                            Exit For
                                        End If
                                    End If
                                Next
                            Else
                                Dim temp As String = "," & ListPars(r.Parameters, , , , writeableonly, r).ToString()
                                uid &= trimEnd(temp.Replace(",", ",Room:").Replace(Chr(34), ""), ",Room:")
                            End If
                        End If

                        If projectInfo Then
                            Dim b As Element = GetProjectInfoElem(MYactiveDoc.doc, MYactiveApp.app)
                            Dim temp As String = "," & ListPars(b.Parameters, , , , writeableonly, b).ToString()
                            uid &= trimEnd(temp.Replace(",", ",Project:").Replace(Chr(34), ""), ",Project:").Replace(vbCrLf, "vbCRLf")
                        End If

                        heads = "UniqueID,Name,Family,Category,"
                    ElseIf itemTypeName.Equals("FamilySymbol") Then
                        heads = "UniqueID,Name,Family,Category,"
                    ElseIf TypeOf item Is HostObject Then
                        ' Without cbType, heads keeps whatever the previous item set.
                        If cbType Then
                            heads = "UniqueID,Name,"
                            Dim temp As String = ",Name," & ListPars(item.GetTypeId.myGetElement.Parameters, MustBeWritable:=writeableonly).ToString
                            uid &= trimEnd(temp.Replace(",", ",Type:").Replace(Chr(34), ""), ",Type:").TrimStart(",")
                        End If
                    Else
                        heads = "UniqueID,Name,"
                    End If
                End If
                If Not cat1 And commonParsOnly Then
                    allNames = commonStringVals(uid.Split(","), allNames)
                    uid = ""
                Else
                    allNames = commonStringVals(uid.Split(","), allNames, True)
                    cat1 = False
                    uid = ""
                End If
                Application.DoEvents()
                If Abort Then
                    formsT.Dispose()
                    Abort = False
                    Return Nothing
                End If
            Next
            formsT.Hide()

            Dim allIT As String = ""
            Dim allITs As SortedDictionary(Of String, String) = New SortedDictionary(Of String, String)
            For Each itm As Parameter In allParsTemp
                allITs.Add(itm.Id.ToString, getHoriVertParName(itm))
            Next
            For Each p As Parameter In allParsTemp
                Dim thisVert As String = getHoriVertParName(p)
                If allITs.Where(Function(a) a.Value.Equals(thisVert)).Count > 1 Then
                    allIT = allIT & thisVert & Utils.idsplitchar & p.Id.IntegerValue.ToString & ","
                Else
                    allIT = allIT & thisVert & ","
                End If
            Next
            Dim allpars As String = ""
            For Each par As String In allNames
                allpars &= par & ","
            Next
            allpars = trimEnd(allpars, ",")

            ' The header line is the fixed leading columns, then the disambiguated parameter
            ' names, then the extra names. ",," is collapsed only inside the extra names.
            uid = heads & allIT & allpars.Replace(",,", ",")
            uid = trimEnd(uid.Trim, ",")
            If staticAndRev Then
                uid = uid & ",Static,RevisionDate"
            End If
            Dim temppars As String() = uid.Split(",")
            temppars = checkForDuplicates(temppars)
            ' Assigned before the parsOnly return, so the caller gets the elements the headers
            ' came from.
            inOutItems = items
            If parsOnly Then
                formsT.Dispose()
                Return temppars
            Else
                pars = temppars
            End If
        End If
        inOutItems = items
        Dim thisLine As String = ""

        ' Sized for every element. Elements that are skipped take no row, and the unused trailing
        ' rows are cut off at the end.
        Dim OutStr(items.Count - 1, pars.GetUpperBound(0)) As String
        For l1 = 0 To OutStr.GetUpperBound(0)
            For l2 = 0 To OutStr.GetUpperBound(1)
                OutStr(l1, l2) = ""
            Next
        Next

        Dim l11 As Integer = 0
        Dim l22 As Integer = 0
        formsT.Show()
        formsT.pBar.Value = 0
        For Each et As Element In items
            ' Elements whose Name contains "{" are not tabled and take no row.
            If Not et.Name Is Nothing Then
                If et.Name.Contains("{") Then
                    Continue For
                End If
            End If
            If Not String.IsNullOrWhiteSpace(filterRule) Then
                If ImportExportFormatted.complexRule(et, filterRule) = 0 Then
                    Continue For
                End If
            End If

            formsT.pBar.PerformStep()
            If et.GetType.Equals(GetType(FamilyInstance)) Then
                Dim a As FamilyInstance = TryCast(et, FamilyInstance)
                If a.Symbol.Family.IsInPlace Then
                    formsT.label.Text = "Processing item " & et.Name & ". Total items " & items.Count
                Else
                    formsT.label.Text = "Processing item " & a.Symbol.Family.Name & ":" & et.Name & ". Total items " & items.Count
                End If
            Else
                formsT.label.Text = "Processing item " & et.Name & ". Total items " & items.Count
            End If
            Application.DoEvents()
            thisLine = ""

            For I1 = 0 To pars.GetUpperBound(0)
                l22 = I1
                If pars(I1) Is Nothing Or pars(I1) = "" Then
                    thisLine = thisLine & ","
                    OutStr(l11, l22) = ""
                Else
                    If pars(I1)(0) = "=" Then
                        OutStr(l11, l22) = pars(I1)
                    Else

                        ' Same "&" and "|" column handling as tableParVals.
                        Dim oneOf() As String = pars(I1).Split({"|"c, "&"c})
                        Dim cposl As Integer = oneOf.GetUpperBound(0)
                        Dim multiResults(cposl) As String
                        For i2 = 0 To cposl
                            Dim thisone As String = oneOf(i2)
                            Dim bullyesno() As String = {"N", "Y"}
                            If AddtlList.Contains(thisone) And et.GetType.Equals(GetType(FamilyInstance)) Then
                                Dim fi As FamilyInstance = CType(et, FamilyInstance)
                                multiResults(i2) = getval(fi, thisone, yesNo:=bullyesno)
                            ElseIf (thisone.ToLower.Equals("static") Or thisone.ToLower.Equals("revisiondate")) And exiVals IsNot Nothing Then
                                Dim match As Boolean = False
                                For l As Integer = 0 To exiVals.GetUpperBound(0)
                                    If et.UniqueId.ToString = exiVals(l, 0) Then
                                        multiResults(i2) = exiVals(l, I1)
                                        match = True
                                        Exit For
                                    End If
                                Next
                                If match = False Then
                                    multiResults(i2) = ""
                                End If
                            Else
                                multiResults(i2) = ImportExportFormatted.complexMath(et, thisone)
                            End If
                        Next
                        If cposl = 0 Then
                            OutStr(l11, l22) = multiResults(0)
                        Else
                            Dim tempJoin As String = ""
                            For i2 = 0 To cposl
                                If pars(I1).Contains("&") Then
                                    If multiResults(i2) IsNot Nothing AndAlso Not multiResults(i2) = "" Then
                                        tempJoin = tempJoin & multiResults(i2) & joinStr
                                    End If
                                Else
                                    If multiResults(i2) IsNot Nothing AndAlso Not multiResults(i2) = "" Then
                                        OutStr(l11, l22) = multiResults(i2)
                                    End If
                                End If
                            Next
                            If pars(I1).Contains("&") Then
                                OutStr(l11, l22) = trimEnd(tempJoin, joinStr)
                            End If
                        End If
                    End If
                End If
            Next

            pStep = pStep + 1

            ' Same cap as tableParVals: with authlevel below 3, at most five rows.
            If authlevel < 3 And pStep > 4 Then
                Exit For
            Else
                If Abort Then
                    formsT.Dispose()
                    tableParValsExtra = Nothing
                    writelog("Aborted Export of Parameter Values")
                    Abort = False
                    Exit Function
                End If
            End If
            l11 += 1
        Next

        formsT.Dispose()

        ' Copies the filled rows into a table of exactly pStep rows.
        If pStep = 0 Then
            MsgBox("No items match criteria")
            Return Nothing
        Else
            Dim OutStr1(pStep - 1, OutStr.GetUpperBound(1)) As String

            For i = 0 To pStep - 1
                For j = 0 To OutStr1.GetUpperBound(1)
                    OutStr1(i, j) = OutStr(i, j)
                Next
            Next
            Return OutStr1
        End If
    End Function


    ''' <summary>
    ''' Builds the value table for the export. Elements come from inOutItems when given, or else
    ''' from the categories, as instances or as types, optionally from linked documents and
    ''' optionally narrowed with a picker. When pars is Nothing, headers are built first from one
    ''' element per type, plus pseudo-columns and prefixed host, type, room and project columns.
    ''' parsOnly returns only those headers. Each element then becomes a row with one cell per
    ''' header, filled by getval, exiVals or complexMath.
    ''' </summary>
    Public Shared Function tableParVals(ByVal cats As List(Of Category), _
                                 ByVal writeableonly As Boolean,
                                 Optional byInstance As Boolean = True, _
                                 Optional useNames As Boolean = False, _
                                 Optional ByVal pars As String() = Nothing, _
                                 Optional ByVal parsOnly As Boolean = False, _
                                 Optional ByVal exiVals As String(,) = Nothing, _
                                 Optional ByVal staticAndRev As Boolean = False, _
                                 Optional ByVal projectInfo As Boolean = False, _
                                 Optional ByVal joinStr As String = ":",
                                 Optional ByVal commonParsOnly As Boolean = True,
                                 Optional ByVal filterRule As String = Nothing,
                                 Optional ByVal pickTypes As Boolean = False,
                                 Optional ByRef inOutItems As List(Of Element) = Nothing,
                                 Optional ByRef filterByPick As String = Nothing,
                                 Optional extraFams As Boolean = False,
                                 Optional allHostPars As Boolean = False,
                                 Optional includeLinks As Boolean = False,
                                 Optional firstItem As Boolean = False
                                 )
        'passed exivals are UID, values in colsequence, UID
        'if sticky static and/or rev selected then the exivals array should contain the original (could be earlier) static/revdate snapshot for any previously sticky exports
        'a subsequent export will then use this val (if exists) rather than current when sticky static/rev options checked.

        If cats Is Nothing And inOutItems Is Nothing Then Return Nothing

        ' Names-only headers are used only for type tables. Instance tables get the UniqueID-led
        ' headers.
        If byInstance Then useNames = False

        ' Sets the shared checkbox fields, not locals, so the extra column groups stay on for
        ' later calls until main copies the form's ticks again. commonParsOnly is turned off for
        ' this call only.
        If allHostPars Then
            cbHost = True
            cbHostType = True
            cbRoom = True
            cbType = True
            commonParsOnly = False
        End If

        Dim items As IList(Of Element) = New List(Of Element)

        ' Supplied elements are used as they are and pickTypes is turned off, so elements already
        ' picked through getCatPars are not offered for picking again.
        If Not inOutItems Is Nothing Then
            items = inOutItems
            pickTypes = False
        Else
            For Each icat As Category In cats
                If Not icat Is Nothing Then
                    Dim allitems As List(Of Element)
                    Dim iFam As New FilteredElementCollector(MYactiveDoc.doc)
                    If byInstance Then
                        allitems = iFam.OfCategory(icat.Id.IntegerValue).WhereElementIsNotElementType.ToElements()
                    Else
                        allitems = iFam.OfCategory(icat.Id.IntegerValue).WhereElementIsElementType.ToElements()
                    End If
                    ' When the category has local elements and firstItem is off, all of them are
                    ' added. With includeLinks, the category's elements from each linked document
                    ' are added as well. With firstItem, only the first local element is added. A
                    ' category with no local elements is searched for in linked documents when
                    ' includeLinks is set.
                    If Not firstItem And allitems IsNot Nothing AndAlso allitems.Count > 0 Then
                        For Each item As Element In allitems
                            items.Add(item)
                        Next
                        If includeLinks Then
                            Dim docs As List(Of Document) = GetLinkedDocuments(MYactiveDoc.doc)
                            For Each doc As Document In docs
                                Dim iFam2 As New FilteredElementCollector(doc)
                                Dim allitems2 As List(Of Element)
                                If byInstance Then
                                    allitems2 = iFam2.OfCategory(icat.Id.IntegerValue).WhereElementIsNotElementType.ToElements()
                                Else
                                    allitems2 = iFam2.OfCategory(icat.Id.IntegerValue).WhereElementIsElementType.ToElements()
                                End If
                                For Each item2 As Element In allitems2
                                    items.Add(item2)
                                Next
                            Next
                        End If
                    ElseIf allitems.Count > 0 Then
                        items.Add(allitems.First)
                    ElseIf includeLinks Then
                        Dim docs As List(Of Document) = GetLinkedDocuments(MYactiveDoc.doc)
                        For Each doc As Document In docs
                            Dim iFam2 As New FilteredElementCollector(doc)
                            Dim allitems2 As List(Of Element)
                            If byInstance Then
                                allitems2 = iFam2.OfCategory(icat.Id.IntegerValue).WhereElementIsNotElementType.ToElements()
                            Else
                                allitems2 = iFam2.OfCategory(icat.Id.IntegerValue).WhereElementIsElementType.ToElements()
                            End If
                            ' With firstItem, the first linked document holding more than one
                            ' element contributes only its first element, and the search stops. A
                            ' document holding exactly one element adds it, and the search
                            ' continues.
                            If allitems2.Count > 1 And firstItem Then
                                items.Add(allitems2.First)
                                Exit For
                            End If
                            For Each item As Element In allitems2
                                items.Add(item)
                            Next
                        Next
                    End If
                End If
            Next
        End If

        If items.Count = 0 Then Return Nothing
        ' Whatever was collected, firstItem leaves only the first element.
        If firstItem Then
            Dim thisone As Element = items.First
            items.Clear()
            items.Add(thisone)
        End If

        ' Pseudo-column names that getval answers for FamilyInstance rows instead of a parameter
        ' lookup. They also head the extra columns built for instances.
        Dim AddtlList() As String = {"Family", "Category", "Level", "Count",
                                     "Room", "RoomNumber", "FromRoom", "ToRoom",
                                     "FacingFlipped", "HandFlipped",
                                     "DesignOption",
                                     "Location", "Rotation", "Axis",
                                     "Mirrored", "ID"}
        Dim pStep As Integer = 0
        Dim formsT As ProgressForm = Utils.progressBar(items.Count, "Tabling Parameters")

        ' Builds one "Family{Type{ID}" entry per distinct type and shows them in
        ' advancedErrorlogbox for picking. For instance tables the entry is the instance's type;
        ' for type tables it is the element itself.
        If pickTypes Then
            Dim filterString As String = ""
            Dim types As New List(Of Integer)
            For Each itm As Element In items
                If byInstance Then
                    Dim t As ElementId = itm.GetTypeId

                    If Not t.Equals(ElementId.InvalidElementId) Then
                        If Not types.Contains(t.IntegerValue) Then
                            types.Add(t.IntegerValue)
                            Dim eType As Element = myGetElement(t)
                            filterString = filterString & eType.myGetFamilyName & "{" & eType.Name & "{" & eType.Id.IntegerValue & "}"
                        End If
                    End If
                Else
                    Dim t As ElementId = itm.Id

                    If Not t.Equals(ElementId.InvalidElementId) Then
                        If Not types.Contains(t.IntegerValue) Then
                            types.Add(t.IntegerValue)
                            filterString = filterString & itm.myGetFamilyName & "{" & itm.Name & "{" & itm.Id.IntegerValue & "}"
                        End If
                    End If
                End If
            Next
            Dim recTypes As String = advancedErrorlogbox(filterString,
                             "Select items to export details for",
                             "Export",
                             "{", "}", "Family{Type{ID",
                             True,
                             "IMPORT EXPORT ANYTHING",
                             True, 1.0R, 1, 0, Nothing, False, True, Nothing,
                             True, True, True, "", False, False, Nothing, False, Nothing, False)
            ' A reply of "2" closes the progress form and returns Nothing.
            If recTypes = "2" Then
                formsT.Dispose()
                Return Nothing
            End If
            Dim a(,) As String = stringToArray(recTypes, False, "}", "{", -1, -1)

            Dim templist As New List(Of Element)
            ' Instance tables keep every element whose type ID appears in column 2 of the reply.
            ' filterByPick gains one ((Family\=\...&Name\=\...)) entry, with quoted values, per
            ' distinct family and name. Entries are joined by "|", and the trailing "|" is
            ' trimmed.
            If byInstance Then
                For i = 0 To a.GetUpperBound(0)
                    For Each itm As Element In items
                        Dim eType As Integer = itm.GetTypeId.IntegerValue
                        If eType.ToString.Equals(a(i, 2)) Then
                            templist.Add(itm)
                            Dim pickEntry As String = "((Family\=\" & itm.myGetFamilyName.myWrap("""") & "&Name\=\" & itm.Name.myWrap("""") & "))|"
                            If filterByPick Is Nothing Then
                                filterByPick = pickEntry
                            End If
                            If Not filterByPick.Contains(pickEntry) Then filterByPick &= "((Family\=\" & itm.myGetFamilyName.myWrap("""") & "&Name\=\" & itm.Name.myWrap("""") & "))|"
                        End If
                    Next
                Next
                items = templist
                filterByPick = filterByPick.trimEnd("|")
            Else
                ' Type tables replace the collected elements with the picked ones, fetched from
                ' the active document by the ID in column 2.
                items.Clear()
                Dim count As Integer = a.GetUpperBound(0)
                For i = 0 To count
                    Dim newItem As Element = MYactiveDoc.doc.GetElement(New ElementId(CInt(a(i, 2))))
                    items.Add(newItem)
                    Dim pickEntry As String = "((Family\=\" & newItem.myGetFamilyName.myWrap("""") & "&Name\=\" & newItem.Name.myWrap("""") & "))|"
                    If filterByPick Is Nothing Then filterByPick = pickEntry
                    If Not filterByPick.Contains(pickEntry) Then filterByPick = filterByPick & pickEntry
                Next
                filterByPick = filterByPick.trimEnd("|")
            End If

            If items.Count = 0 Then
                MsgBox("No items selected. Nothing to export.")
                formsT.Dispose()
                Return Nothing
            Else
                ' inOutItems gets a copy of the picked list. The header step below may shrink
                ' items to one element, and this copy is what restores the full picked set
                ' afterwards.
                inOutItems = New List(Of Element)
                For Each ele As Element In items
                    inOutItems.Add(ele)
                Next
            End If
        End If

        If pars Is Nothing Then
            Dim cat1 As Boolean = True
            Dim allParsTemp As SortedSet(Of Parameter) = New SortedSet(Of Parameter)(New parComparer)
            Dim allNames() As String = Nothing
            Dim allIds As New List(Of ElementId)
            ' commonParsOnly alone turns on the quick search. When only headers are wanted from
            ' all parameters, the user is asked instead. A quick search reads headers from the
            ' first element only.
            Dim quickSearch As Boolean = commonParsOnly
            If parsOnly And Not commonParsOnly Then
                myCatsAsString(cats, "/")
                If MsgBox("Do a quick search for appropriate " & myCatsAsString(cats, "/") & " parameters?", vbYesNo) = MsgBoxResult.Yes Then
                    quickSearch = True
                End If
            End If
            ' Also sets firstItem, so the second header pass stops after its first element. When
            ' pickTypes is off, inOutItems then becomes this one-element list, and any value rows
            ' built in this call come from that one element.
            If quickSearch Then
                firstItem = True
                Dim item As Element = items.First
                items.Clear()
                items.Add(item)
            End If

            ' First header pass. Elements are deduplicated by type ID, or by their own ID for type
            ' elements, so each type contributes its parameter set once. commonParSetVals gets
            ' True for the first element, and for every element when commonParsOnly is off.
            For Each item As Element In items
                If parsOnly Then formsT.pBar.PerformStep()
                If Not item Is Nothing Then
                    If Not item.GetTypeId = ElementId.InvalidElementId Then
                        If allIds.Contains(item.GetTypeId) Then Continue For
                        allIds.Add(item.GetTypeId)
                    Else
                        Dim itype As ElementType = TryCast(item, ElementType)
                        If Not itype Is Nothing Then
                            If allIds.Contains(itype.Id) Then Continue For
                            allIds.Add(itype.Id)

                        End If
                    End If
                End If
                If Not cat1 And commonParsOnly Then
                    allParsTemp = commonParSetVals(item.Parameters, allParsTemp, False, writeableonly)
                Else
                    allParsTemp = commonParSetVals(item.Parameters, allParsTemp, True, writeableonly)
                End If
                cat1 = False
                Application.DoEvents()
                If Abort Then
                    formsT.Dispose()
                    Abort = False
                    Return Nothing
                End If
            Next
            Dim uid As String = ""
            Dim heads As String = ""
            Dim allids1 As IList(Of ElementId) = New List(Of ElementId)
            cat1 = True
            ' The first pass may have filled the bar when parsOnly is set, so it is reset for the
            ' second pass.
            If formsT.pBar.Value >= formsT.pBar.Maximum Then formsT.pBar.Value = 0
            ' Second header pass, collecting extra column names. Instances and annotation symbols
            ' contribute once per symbol: first the AddtlList names, then the prefixed parameter
            ' names of their type, host, host type, room and project information, as the shared
            ' flags and projectInfo allow.
            For Each item As Element In items
                formsT.pBar.PerformStep()
                If useNames Then
                    If item.GetType.Name.Equals("FamilySymbol") Then
                        heads = "Category,Family,Type Name,"
                    Else
                        heads = "Category,Type,Type Name,"
                    End If
                Else
                    Dim itemTypeName As String = item.GetType.Name
                    ' In the Revit API, AnnotationSymbol derives from FamilyInstance, so the cast
                    ' holds for both.
                    If itemTypeName.Equals("FamilyInstance") Or itemTypeName.Equals("AnnotationSymbol") Then
                        Dim a As FamilyInstance = CType(item, FamilyInstance)
                        uid = ""
                        If allids1.Contains(a.Symbol.Id) Then Continue For
                        allids1.Add(a.Symbol.Id)
                        For i = 0 To AddtlList.Count - 1
                            uid &= AddtlList(i) & ","
                        Next
                        ' Example: type parameters Width and Height give ",Name,Width,Height".
                        ' Replacing each comma with ",Type:" gives
                        ' ",Type:Name,Type:Width,Type:Height". trimEnd drops any trailing ",Type:"
                        ' and TrimStart drops the leading comma, leaving
                        ' "Type:Name,Type:Width,Type:Height". The Host, HostType, Room and Project
                        ' columns follow the same pattern with their own prefix.
                        If cbType Then
                            Dim temp As String = ",Name," & ListPars(a.Symbol.Parameters, MustBeWritable:=writeableonly).ToString
                            uid &= trimEnd(temp.Replace(",", ",Type:").Replace(Chr(34), ""), ",Type:").TrimStart(",")
                        End If
                        If Not a.Host Is Nothing And (cbHost Or cbHostType) Then
                            If cbHost Then
                                Dim temp As String = "," & ListPars(a.Host.Parameters, , , , writeableonly, a.Host).ToString
                                uid &= trimEnd(temp.Replace(",", ",Host:").Replace(Chr(34), ""), ",Host:")
                            End If
                            If cbHostType Then
                                Dim hostObj As HostObject = TryCast(a.Host, HostObject)
                                If hostObj IsNot Nothing Then
                                    Dim temp As String = "," & ListPars(MYactiveDoc.doc.GetElement(hostObj.GetTypeId).Parameters, , , , writeableonly, MYactiveDoc.doc.GetElement(hostObj.GetTypeId)).ToString
                                    uid &= trimEnd(temp.Replace(",", ",HostType:").Replace(Chr(34), ""), ",HostType:")
                                End If
                            End If
                        End If
                        If cbRoom Then
                            Dim r As Architecture.Room
                            r = myGetRoom(CType(item, FamilyInstance), roomType.Room)
                            ' When this instance is in no room, the other elements from index 1 on
                            ' are searched. The room of the first instance found in one supplies
                            ' the Room: names.
                            If r Is Nothing Then
                                For j = 1 To items.Count - 1
                                    Dim itm As Element = items(j)
                                    If itm.GetType.Name.Equals("FamilyInstance") Then
                                        Dim i As FamilyInstance = CType(itm, FamilyInstance)
                                        r = myGetRoom(i, roomType.Room)
                                        If Not r Is Nothing Then
                                            Dim temp As String = "," & ListPars(r.Parameters, , , , writeableonly, r).ToString()
                                            uid &= trimEnd(temp.Replace(",", ",Room:").Replace(Chr(34), ""), ",Room:")
                                            Exit For
                                        End If
                                    End If
                                Next
                            Else
                                Dim temp As String = "," & ListPars(r.Parameters, , , , writeableonly, r).ToString()
                                uid &= trimEnd(temp.Replace(",", ",Room:").Replace(Chr(34), ""), ",Room:")
                            End If
                        End If

                        ' Line breaks in project parameter names become the text "vbCRLf", so each
                        ' name stays within one header.
                        If projectInfo Then
                            Dim b As Element = GetProjectInfoElem(MYactiveDoc.doc, MYactiveApp.app)
                            Dim temp As String = "," & ListPars(b.Parameters, , , , writeableonly, b).ToString()
                            uid &= trimEnd(temp.Replace(",", ",Project:").Replace(Chr(34), ""), ",Project:").Replace(vbCrLf, "vbCRLf")
                        End If

                        ' heads is overwritten for every item. The leading columns therefore
                        ' follow the last item processed, or the first when firstItem is set.
                        heads = "UniqueID,Name,Family,Category,"
                    ElseIf itemTypeName.Equals("FamilySymbol") Then
                        heads = "UniqueID,Name,Family,Category,"
                    ElseIf TypeOf item Is HostObject Then
                        ' Host-object type parameters are read from the element's own document,
                        ' which matters when linked elements are included.
                        heads = "UniqueID,Name,"
                        If cbType Then
                            Dim temp As String = ",Name," & ListPars(item.GetTypeId.myGetElement(item.Document).Parameters, MustBeWritable:=writeableonly).ToString
                            uid &= trimEnd(temp.Replace(",", ",Type:").Replace(Chr(34), ""), ",Type:").TrimStart(",")
                        End If
                    ElseIf itemTypeName.Equals("TextNote") Then
                        heads = "UniqueID,Text,"
                    Else
                        heads = "UniqueID,Name,"
                    End If
                End If
                ' The extra names are folded into allNames with the same first-or-common rule as
                ' the parameter pass, and uid is cleared for the next item.
                If Not cat1 And commonParsOnly Then
                    allNames = commonStringVals(uid.Split(","), allNames)
                    uid = ""
                Else
                    allNames = commonStringVals(uid.Split(","), allNames, True)
                    cat1 = False
                    uid = ""
                End If
                If firstItem Then GoTo firstItemExport
                Application.DoEvents()
                If Abort Then
                    formsT.Dispose()
                    Abort = False
                    Return Nothing
                End If
            Next
firstItemExport:
            formsT.Hide()

            ' Parameter display names from getHoriVertParName that occur more than once get
            ' Utils.idsplitchar and the parameter ID appended. Example: two parameters both shown
            ' as "Mark", with IDs 101 and 202, become "Mark" + idsplitchar + "101" and "Mark" +
            ' idsplitchar + "202".
            Dim allIT As String = ""
            Dim allITs As SortedDictionary(Of String, String) = New SortedDictionary(Of String, String)
            For Each itm As Parameter In allParsTemp
                allITs.Add(itm.Id.ToString, getHoriVertParName(itm))
            Next
            For Each p As Parameter In allParsTemp
                Dim thisVert As String = getHoriVertParName(p)
                If allITs.Where(Function(a) a.Value.Equals(thisVert)).Count > 1 Then
                    allIT = allIT & thisVert & Utils.idsplitchar & p.Id.IntegerValue.ToString & ","
                Else
                    allIT = allIT & thisVert & ","
                End If
            Next
            Dim allpars As String = ""
            If allNames IsNot Nothing Then
                For Each par As String In allNames
                    If String.IsNullOrWhiteSpace(par) Then Continue For
                    allpars &= par & ","
                Next
            End If
            ' Type tables end with "Count" and "Marks" columns.
            If Not byInstance Then
                allpars &= "Count,Marks"
            End If
            allpars = trimEnd(allpars, ",")

            ' The header line is the leading columns, then the disambiguated parameter names, then
            ' the extra names with ",," collapsed, and a trailing comma is trimmed. staticAndRev
            ' adds Static and RevisionDate, which the value loop fills from exiVals.
            uid = heads & allIT & allpars.Replace(",,", ",")
            uid = trimEnd(uid.Trim, ",")
            If staticAndRev Then
                uid = uid & ",Static,RevisionDate"
            End If
            Dim temppars As String() = uid.Split(",")
            ' checkForDuplicates handles repeated names before the list is returned or used.
            temppars = checkForDuplicates(temppars)

            ' Without pickTypes, the caller receives the elements used here. With pickTypes, items
            ' is restored from the copy made after picking.
            If Not pickTypes Then
                inOutItems = CType(items, List(Of Element))
            Else
                items = inOutItems
            End If
            If parsOnly Then
                formsT.Dispose()
                Return temppars
            Else
                pars = temppars
            End If
        End If

        If Not pickTypes Then
            inOutItems = CType(items, List(Of Element))
        Else
            items = inOutItems
        End If
        Dim thisLine As String = ""

        ' Sized for every element. Skipped elements take no row, and the unused trailing rows are
        ' cut off at the end.
        Dim OutStr(items.Count - 1, pars.GetUpperBound(0)) As String
        For l1 = 0 To OutStr.GetUpperBound(0)
            For l2 = 0 To OutStr.GetUpperBound(1)
                OutStr(l1, l2) = ""
            Next
        Next

        Dim l11 As Integer = 0
        Dim l22 As Integer = 0
        formsT.Show()
        formsT.pBar.Value = 0

        For Each et As Element In items
            ' Elements whose Name contains "{" are not tabled and take no row.
            If et.Name Is Nothing OrElse Not et.Name.Contains("{") Then
                ' A non-empty filterRule is evaluated for each element by complexRule. A result of
                ' 0 drops the element.
                If Not String.IsNullOrWhiteSpace(filterRule) Then
                    If ImportExportFormatted.complexRule(et, filterRule) = 0 Then
                        Continue For
                    End If
                End If
                formsT.pBar.PerformStep()
                If et.GetType.Equals(GetType(FamilyInstance)) Then
                    Dim a As FamilyInstance = TryCast(et, FamilyInstance)
                    If a.Symbol.Family.IsInPlace Then
                        formsT.label.Text = "Processing item " & et.Name & ". Total items " & items.Count
                    Else
                        formsT.label.Text = "Processing item " & a.Symbol.Family.Name & ":" & et.Name & ". Total items " & items.Count
                    End If
                Else
                    formsT.label.Text = "Processing item " & et.Name & ". Total items " & items.Count
                End If
                Application.DoEvents()
                thisLine = ""

                For I1 = 0 To pars.GetUpperBound(0)
                    l22 = I1
                    ' An empty header gives an empty cell.
                    If pars(I1) Is Nothing Or pars(I1) = "" Then
                        thisLine = thisLine & ","
                        OutStr(l11, l22) = ""
                    Else
                        ' A header starting with "=" is copied as it is into that cell of every
                        ' row.
                        If pars(I1)(0) = "=" Then
                            OutStr(l11, l22) = pars(I1)
                        Else

                            ' A header split by "|" or "&" is evaluated part by part. If "&" is
                            ' present, all non-empty results are joined with joinStr; with only
                            ' "|", the last non-empty result wins. Example: "Mark&Comments" with
                            ' "D1" and "" gives "D1". "Mark|Comments" with "D1" and "Note" gives
                            ' "Note". Two empty parts leave "".
                            Dim oneOf() As String = pars(I1).Split({"|"c, "&"c})
                            Dim cposl As Integer = oneOf.GetUpperBound(0)
                            Dim multiResults(cposl) As String
                            For i2 = 0 To cposl
                                Dim thisone As String = oneOf(i2)
                                Dim bullyesno() As String = {"N", "Y"}
                                ' Pseudo-columns go to getval only for exact FamilyInstance
                                ' objects, with "N" and "Y" for flags. Subclasses such as
                                ' AnnotationSymbol fail the exact type check and go to
                                ' complexMath.
                                If AddtlList.Contains(thisone) And et.GetType.Equals(GetType(FamilyInstance)) Then
                                    Dim fi As FamilyInstance = CType(et, FamilyInstance)
                                    multiResults(i2) = getval(fi, thisone, yesNo:=bullyesno)
                                ElseIf (thisone.ToLower.Equals("static") Or thisone.ToLower.Equals("revisiondate")) And Not exiVals Is Nothing Then
                                    Dim match As Boolean = False
                                    For l As Integer = 0 To exiVals.GetUpperBound(0)
                                        If et.UniqueId.ToString = exiVals(l, 0) Then
                                            multiResults(i2) = exiVals(l, I1)
                                            match = True
                                            Exit For
                                        End If
                                    Next
                                    If match = False Then
                                        multiResults(i2) = ""
                                    End If
                                Else
                                    ' All other names, plain parameters included, are resolved by
                                    ' complexMath.
                                    multiResults(i2) = ImportExportFormatted.complexMath(et, thisone)
                                End If
                            Next
                            If cposl = 0 Then
                                OutStr(l11, l22) = multiResults(0)
                            Else
                                Dim tempJoin As String = ""
                                For i2 = 0 To cposl
                                    If pars(I1).Contains("&") Then
                                        If multiResults(i2) IsNot Nothing AndAlso Not multiResults(i2) = "" Then
                                            tempJoin = tempJoin & multiResults(i2) & joinStr
                                        End If
                                    Else
                                        If multiResults(i2) IsNot Nothing AndAlso Not multiResults(i2) = "" Then
                                            OutStr(l11, l22) = multiResults(i2)
                                        End If
                                    End If
                                Next
                                If pars(I1).Contains("&") Then
                                    OutStr(l11, l22) = trimEnd(tempJoin, joinStr)
                                End If
                            End If
                        End If
                    End If
                Next

                pStep = pStep + 1

                ' With authlevel below 3, the loop stops after five rows.
                If authlevel < 3 And pStep > 4 Then
                    Exit For
                Else
                    ' Abort clears the shared flag, logs the abort and returns Nothing.
                    If Abort Then
                        formsT.Dispose()
                        tableParVals = Nothing
                        writelog("Aborted Export of Parameter Values")
                        Abort = False
                        Exit Function
                    End If
                End If
                l11 += 1
            End If
        Next

        formsT.Dispose()

        ' When no row was written, for example because every element was filtered out, a message
        ' is shown and Nothing is returned.
        If pStep = 0 Then
            MsgBox("No items match criteria")
            Return Nothing
        Else
            ' Copies the first pStep rows. pStep and l11 advance together, so these are exactly
            ' the filled rows.
            Dim OutStr1(pStep - 1, OutStr.GetUpperBound(1)) As String

            For i = 0 To pStep - 1
                For j = 0 To OutStr1.GetUpperBound(1)
                    OutStr1(i, j) = OutStr(i, j)
                Next
            Next
            Return OutStr1
        End If
    End Function

    ''' <summary>
    ''' Maps the listed pseudo-column names to False. Names not listed leave the Boolean result at
    ''' its default, which is also False.
    ''' </summary>
    Private Function chkvalisWritable(fi As FamilyInstance,
                        str As String) As Boolean
        Try
            Select Case str
                Case "Family"
                    chkvalisWritable = False
                Case "Design Option", "DesignOption"
                    chkvalisWritable = False
                Case "FromRoom"
                    chkvalisWritable = False
                Case "ToRoom"
                    chkvalisWritable = False
                Case "Room"
                    chkvalisWritable = False
                Case "RoomNumber"
                    chkvalisWritable = False
                Case "FacingFlipped"
                    chkvalisWritable = False
                Case "HandFlipped"
                    chkvalisWritable = False
                Case "Mirrored"
                    chkvalisWritable = False
                Case "Level"
                    chkvalisWritable = False
            End Select
        Catch ex As Exception
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Returns the value of a pseudo-column for one instance. Flags give yesNo(1) for True and
    ''' yesNo(0) for False, or True/False text when yesNo is Nothing. Names not listed, and
    ''' Location, Rotation or Axis when the location is not of the expected kind, return Nothing.
    ''' Any exception returns "".
    ''' </summary>
    Public Shared Function getval(fi As FamilyInstance,
                        str As String,
                        Optional iswriteOnly As Boolean = False,
                        Optional yesNo() As String = Nothing) As String
        Try
            Select Case str
                Case "ID"
                    getval = fi.Id.ToString
                Case "Family"
                    getval = fi.Symbol.Family.Name
                Case "Category"
                    getval = fi.Category.Name
                Case "Count"
                    ' Count is "1" for every instance.
                    getval = "1"
                Case "Design Option", "DesignOption"
                    ' An element with no design option throws on Name, and the Catch turns that
                    ' into "".
                    getval = CType(fi.DesignOption, Element).Name.ToString
                Case "FromRoom"
                    Dim r As Autodesk.Revit.DB.Architecture.Room
                    r = myGetRoom(fi, roomType.FromRoom)
                    If Not r Is Nothing Then
                        Return r.Name
                    Else
                        Return ""
                    End If
                Case "ToRoom"
                    Dim r As Autodesk.Revit.DB.Architecture.Room
                    r = myGetRoom(fi, roomType.ToRoom)
                    If Not r Is Nothing Then
                        Return r.Name
                    Else
                        Return ""
                    End If
                Case "Room"
                    Dim r As Autodesk.Revit.DB.Architecture.Room
                    r = myGetRoom(fi, roomType.Room)
                    If Not r Is Nothing Then
                        Return r.Name
                    Else
                        Return ""
                    End If
                Case "RoomNumber"
                    Dim r As Autodesk.Revit.DB.Architecture.Room
                    r = myGetRoom(fi, roomType.Room)
                    If Not r Is Nothing Then
                        Return r.Number
                    Else
                        Return ""
                    End If
                Case "FacingFlipped"
                    If Not yesNo Is Nothing Then
                        If fi.FacingFlipped Then Return yesNo(1) Else Return yesNo(0)
                    Else
                        getval = fi.FacingFlipped.ToString
                    End If
                Case "HandFlipped"
                    If Not yesNo Is Nothing Then
                        If fi.HandFlipped Then Return yesNo(1) Else Return yesNo(0)
                    Else
                        getval = fi.HandFlipped.ToString
                    End If
                Case "Mirrored"
                    If Not yesNo Is Nothing Then
                        If fi.Mirrored Then Return yesNo(1) Else Return yesNo(0)
                    Else
                        getval = fi.Mirrored.ToString
                    End If
                Case "Level"
                    ' The level comes from getLevelbyID on the instance's LevelId. An unknown
                    ' level throws, and the Catch turns that into "".
                    Return getLevelbyID(fi.LevelId).Name.ToString
                Case "Location"
                    Dim l As Autodesk.Revit.DB.LocationPoint = TryCast(fi.Location, Autodesk.Revit.DB.LocationPoint)
                    If Not l Is Nothing Then
                        Return strXYZfull(l.Point)
                    End If
                Case "Rotation"
                    Dim l As Autodesk.Revit.DB.LocationPoint = TryCast(fi.Location, Autodesk.Revit.DB.LocationPoint)
                    If Not l Is Nothing Then
                        ' Rotation is converted from the native angle with unitsNativetoProj and
                        ' SpecTypeId.Angle.
                        Return Utils.unitsNativetoProj(l.Rotation.ToString, SpecTypeId.Angle, True)
                    End If
                Case "Axis"
                    Dim l As Autodesk.Revit.DB.LocationCurve = TryCast(fi.Location, Autodesk.Revit.DB.LocationCurve)
                    If Not l Is Nothing Then
                        ' Axis is the curve's start and end points joined by ":".
                        Return strXYZfull(l.Curve.GetEndPoint(0)) & ":" & strXYZfull(l.Curve.GetEndPoint(1))
                    End If
            End Select
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Applies a spreadsheet back to the model row by row. A row whose first cell is UniqueID,
    ''' Category or Type becomes the current header row, and the rows after it are applied according
    ''' to that header. UniqueID rows update, rename or delete one element and its type, host, host
    ''' type or room. Category and Type rows update element types found by name. Results are
    ''' collected and shown at the end, and True is returned only when the update log is not empty.
    ''' </summary>
    Public Shared Function importMulti(ByVal applyNull As Boolean, _
                        Optional ignoreFileCheck As Boolean = False,
                        Optional ignoreVals() As String = Nothing,
                        Optional passedFileName As String = "",
                        Optional maxAllowedRows As Integer = 10) As Boolean
        'ignore vals : array of terms to ignore in first column
        If Not passedFileName = "" Then outFile = passedFileName
        Dim file As String = outFile
        Dim rowStart As Long = 0
        Dim rowFinish As Long = 0
        Dim useFirstWord As Boolean = False
        Dim sheetIndex As Integer = -1
        Dim namesheet As String = ""
        Dim DelBlankRows As Boolean = False

        ' DelBlankRows is False, so blank rows are kept. The empty-first-cell checks in each mode
        ' skip them.
        Dim temp(,) As String = ExcelRead(file, rowStart, rowFinish, useFirstWord, sheetIndex, namesheet, DelBlankRows)

        Dim er1 As Integer = 0
        'look for where uid starts
        Dim uidPos As Integer = 0
        Dim updateCount As Integer = 0
        Dim returnVal As Boolean

        ' Normally row 0 must start with UniqueID, Category or Type. With ignoreFileCheck, the
        ' first row whose first cell contains "uniqueid" in any case becomes the header row. If no
        ' row does, row 0 is used.
        If Not ignoreFileCheck Then
            If temp(uidPos, 0) <> "UniqueID" And temp(uidPos, 0) <> "Category" And temp(uidPos, 0) <> "Type" Then
                MsgBox("First field must be UniqueID, Category, or Type")
                Return False
            End If
        Else
            For i = 0 To temp.GetUpperBound(0)
                If temp(i, 0).ToLower.Contains("uniqueid") Then
                    uidPos = i
                    Exit For
                End If
            Next
        End If

        Dim formsI As ProgressForm = Utils.progressBar(temp.GetUpperBound(0), "Updating parameters from Excel")

        Dim s1 As String = ""
        Dim functioname As String = ""
        ' A header row found inside the data moves uidPos to that row, so a sheet holding several
        ' tables one after another is processed table by table.
        For er1 = uidPos + 1 To temp.GetUpperBound(0)
            formsI.pBar.PerformStep()
            ' Item numbers count from the current header row, so they restart after each header
            ' row.
            formsI.label.Text = "Processing item " & (er1 - uidPos - 1).ToString & " of " & CStr(temp.GetUpperBound(0) - uidPos - 1)
            Application.DoEvents()

            ' A row is skipped when its lower-cased first cell contains any of ignoreVals. Only
            ' the cell is lower-cased, so the terms must be given in lower case to match.
            If Not ignoreVals Is Nothing Then
                For i = 0 To ignoreVals.GetUpperBound(0)
                    If temp(er1, 0).ToLower.Contains(ignoreVals(i)) Then
                        GoTo nextrow
                    End If
                Next
            End If

            ' The loop ends as soon as authCounter(3, maxAllowedRows, er1) returns False.
            If Not authCounter(3, maxAllowedRows, er1) Then Exit For
            ' updateCount counts the header rows met in the data.
            If temp(er1, 0) = "UniqueID" Or temp(er1, 0) = "Category" Or temp(er1, 0) = "Type" Then
                uidPos = er1
                updateCount += 1
                Continue For
            Else
                If temp(uidPos, 0) = "UniqueID" Then
                    Dim msg As String = ""
                    Dim checkDelete As Boolean = False
                    If temp(er1, 0) Is Nothing Or temp(er1, 0) = "" Then
                        Continue For
                    Else
                        ' One or more leading "-" mark the row for deletion. They are trimmed so
                        ' the rest can be looked up as a UniqueId: "-abc" deletes the element
                        ' whose UniqueId is "abc".
                        If temp(er1, 0)(0) = "-" Then
                            checkDelete = True
                            temp(er1, 0) = temp(er1, 0).TrimStart("-"c)
                        End If
                        ' Rows are matched by UniqueId. Unknown ones are logged with the second
                        ' cell and skipped.
                        Dim et As Element = MYactiveDoc.doc.GetElement(temp(er1, 0))
                        If et Is Nothing Then
                            writelog("Item of UniqueID " & temp(er1, 0) & ":" & temp(er1, 1) & " not found.")
                            Continue For
                        Else
                            ' The element's workset is checked now. The type, host, host type and
                            ' room checks run at most once per row, the first time one of their
                            ' columns needs them, and the *done flags record that they have run.
                            Dim editable As Boolean = getWSIsEditable(et.WorksetId)
                            Dim teditable As Boolean = True
                            Dim eeditable As Boolean = True
                            Dim meditable As Boolean = True
                            Dim reditable As Boolean = True
                            Dim typedone As Boolean = False
                            Dim hosttypedone As Boolean = False
                            Dim hostdone As Boolean = False
                            Dim roomdone As Boolean = False

                            ' Deletion ignores the row's other cells, and success or failure goes
                            ' into the update log. Continue For also bypasses the abort check at
                            ' nextrow for this row.
                            If checkDelete Then
                                Try
                                    Dim tname As String = et.Name
                                    MYactiveDoc.doc.Delete(et.Id)
                                    functioname &= "Deleted{" & tname & "}"
                                Catch ex As Exception
                                    functioname &= "FAILED Delete of{" & et.Name & "}"
                                End Try
                                Continue For
                            End If
                            For j = 1 To temp.GetUpperBound(1)
                                Dim thisHead As String = temp(uidPos, j)
                                ' A "name" header renames the element when the cell differs and
                                ' the element's workset is editable. Unlike the other columns,
                                ' this is not gated by applyNull.
                                If thisHead.ToLower.Equals("name") And editable Then
                                    If Not et.Name = temp(er1, j) Then
                                        Try
                                            Dim tname As String = et.Name
                                            et.Name = temp(er1, j)
                                            msg &= "Renamed{" & tname & "{" & temp(er1, j) & "}"
                                        Catch ex As Exception
                                            msg &= "FAILED Rename of {" & et.Name & "{" & temp(er1, j) & "}"
                                        End Try
                                    End If
                                ElseIf applyNull Or Not temp(er1, j) = "" Then
                                    ' Split at the first colon: "Type:Width" gives the prefix
                                    ' "Type" and the parameter "Width".
                                    If thisHead.Contains(":") Then
                                        Dim paramname As String = Right(thisHead, thisHead.Length - thisHead.IndexOf(":") - 1)
                                        Dim fihead As String = Left(thisHead, thisHead.IndexOf(":"))
                                        If et.GetType.Name.Equals("FamilyInstance") Or et.GetType.Name.Equals("AnnotationSymbol") Then
                                            Dim fi As FamilyInstance = CType(et, FamilyInstance)
                                            ' The prefix is lower-cased, so "Type:", "type:" and
                                            ' "TYPE:" all select the same case.
                                            Select Case fihead.ToLower
                                                Case "type"
                                                    If Not typedone Then
                                                        typedone = True
                                                        teditable = getWSIsEditable(fi.Symbol.WorksetId)
                                                        ' A non-editable type is reported once in s1, and
                                                        ' its columns are skipped for the rest of the row.
                                                        If Not teditable Then
                                                            s1 &= "Type Item " & fi.Symbol.Name & " is currently not editable. Owner is " & getWSOwnerbyId(fi.Symbol.WorksetId)
                                                        End If
                                                    End If
                                                    If Not teditable Then Continue For
                                                    Dim changeIt As Boolean = False
                                                    Dim createdVal As String = ""
                                                    ' Exceptions from the type write are logged and
                                                    ' reported as a failed update.
                                                    Try
                                                        createdVal = GetSetParVal(fi.Symbol, paramname, temp(er1, j), , , , , , , changeIt)
                                                    Catch ex As Exception
                                                        Debug.Print("ok")
                                                        writelog("Type update of " & paramname & " failed: " & ex.Message)
                                                        msg &= "-- FAILED Type Update " & ex.Message & " - " & thisHead.myWrap("""") & "{" & temp(er1, j) & "}"
                                                    End Try
                                                    ' changeIt tells whether the value was changed. If
                                                    ' it was not, any returned text is logged as a
                                                    ' failure.
                                                    If changeIt Then
                                                        msg &= "-- Updated Type " & paramname.myWrap("""") & "{" & temp(er1, j) & "}"
                                                    Else
                                                        If Not String.IsNullOrWhiteSpace(createdVal) Then
                                                            msg &= "-- FAILED Type Update " & createdVal & " - " & thisHead.myWrap("""") & "{" & temp(er1, j) & "}"
                                                        End If
                                                    End If
                                                Case "hosttype"
                                                    If Not fi.Host Is Nothing Then
                                                        If Not hosttypedone Then
                                                            hosttypedone = True
                                                            ' The host type is fetched from the host's type ID,
                                                            ' and its workset is checked once per row, like the
                                                            ' type's.
                                                            meditable = Utils.getWSIsEditable(MYactiveDoc.doc.GetElement(fi.Host.GetTypeId).WorksetId)
                                                            If Not meditable Then
                                                                s1 &= "Host Type Item " & MYactiveDoc.doc.GetElement(fi.Host.GetTypeId).Name & " is currently not editable. Owner is " & getWSOwnerbyId(MYactiveDoc.doc.GetElement(fi.Host.GetTypeId).WorksetId)
                                                            End If
                                                        End If
                                                        If Not meditable Then Continue For
                                                        Dim changeIt As Boolean = False
                                                        Dim createdVal As String = GetSetParVal(MYactiveDoc.doc.GetElement(fi.Host.GetTypeId), paramname, temp(er1, j), , , , , , , changeIt)
                                                        If changeIt Then
                                                            msg &= "-- Updated Host Type" & paramname.myWrap("""") & "{" & temp(er1, j) & "}"
                                                            ' After a successful write, Continue For simply
                                                            ' moves on to the next column.
                                                            Continue For
                                                        ElseIf Not String.IsNullOrWhiteSpace(createdVal) And Not createdVal = temp(er1, j) Then
                                                            msg &= "-- FAILED Host Type Update " & createdVal & " - " & thisHead.myWrap("""") & "{" & temp(er1, j) & "}"
                                                        End If
                                                    End If
                                                Case "host"
                                                    If Not fi.Host Is Nothing Then
                                                        If Not hostdone Then
                                                            hostdone = True
                                                            eeditable = getWSIsEditable(fi.Host.WorksetId)
                                                            If Not eeditable Then
                                                                s1 &= "Host Item " & fi.Host.Name & " is currently not editable. Owner is " & getWSOwnerbyId(fi.Host.WorksetId)
                                                            End If
                                                        End If
                                                        If Not eeditable Then Continue For
                                                        Dim changeIt As Boolean = False
                                                        Dim createdVal As String = GetSetParVal(fi.Host, paramname, temp(er1, j), , , , , , , changeIt)
                                                        If changeIt Then
                                                            msg &= "-- Updated Host " & paramname.myWrap("""") & "{" & temp(er1, j) & "}"
                                                            Continue For
                                                        ElseIf Not String.IsNullOrWhiteSpace(createdVal) And Not createdVal = temp(er1, j) Then
                                                            msg &= "-- FAILED Host Update " & createdVal & " - " & paramname.myWrap("""") & "{" & temp(er1, j) & "}"
                                                        End If
                                                    End If
                                                Case "room"
                                                    ' The room is looked up again with myGetRoom each
                                                    ' time it is needed.
                                                    If Not myGetRoom(fi, roomType.Room) Is Nothing Then
                                                        If Not roomdone Then
                                                            roomdone = True
                                                            reditable = getWSIsEditable(myGetRoom(fi, roomType.Room).WorksetId)
                                                            If Not reditable Then
                                                                s1 &= "Room " & myGetRoom(fi, roomType.Room).Name & " is currently not editable. Owner is " & getWSOwnerbyId(myGetRoom(fi, roomType.Room).WorksetId)
                                                            End If
                                                        End If
                                                        If reditable Then
                                                            Dim changeIt As Boolean = False
                                                            Dim createdVal As String = GetSetParVal(myGetRoom(fi, roomType.Room), paramname, temp(er1, j), , , , , , , changeIt)
                                                            If changeIt Then
                                                                msg &= "-- Updated Room " & paramname.myWrap("""") & "{" & temp(er1, j) & "}"
                                                            ElseIf Not String.IsNullOrWhiteSpace(createdVal) And Not createdVal = temp(er1, j) Then
                                                                msg &= "-- FAILED Room update " & createdVal & " - " & paramname.myWrap("""") & "{" & temp(er1, j) & "}"
                                                            End If
                                                        End If
                                                    End If
                                            End Select
                                        ElseIf et.GetType.Name.Equals("FamilySymbol") Then
                                            Dim fT As FamilySymbol = CType(et, FamilySymbol)
                                            Select Case fihead.ToLower
                                                Case "type"
                                                    If Not typedone Then
                                                        typedone = True
                                                        teditable = getWSIsEditable(fT.WorksetId)
                                                        If Not teditable Then
                                                            s1 &= "Type Item " & fT.Name & " is currently not editable. Owner is " & getWSOwnerbyId(fT.WorksetId)
                                                        End If
                                                    End If
                                                    If teditable Then
                                                        Dim changeIt As Boolean = False
                                                        Dim createdVal As String = ""
                                                        Try
                                                            createdVal = GetSetParVal(fT, paramname, temp(er1, j), , , , , , , changeIt)
                                                        Catch ex As Exception
                                                            Debug.Print("ok")
                                                        End Try
                                                        If changeIt Then
                                                            msg &= "-- Updated Type " & paramname.myWrap("""") & "{" & temp(er1, j) & "}"
                                                        Else
                                                            If Not String.IsNullOrWhiteSpace(createdVal) And Not createdVal = temp(er1, j) Then
                                                                msg &= "-- " & createdVal & " - " & paramname.myWrap("""") & "{" & temp(er1, j) & "}"
                                                            End If
                                                        End If
                                                    End If
                                                Case Else
                                                    msg &= " -- Symbol Update not possible " & paramname.myWrap("""") & "{" & temp(er1, j) & "}"
                                            End Select
                                        Else
                                            ' Other elements must be HostObjects to use prefixed
                                            ' columns. Only the "Type:" prefix is applied, to the
                                            ' element's type, and other prefixes are ignored.
                                            Dim fT As HostObject = TryCast(et, HostObject)

                                            If fT Is Nothing Then
                                                writelog("Failed hostobject conversion for " & et.GetType.Name.ToString)
                                            Else
                                                Select Case fihead.ToLower
                                                    Case "type"
                                                        Dim sType As Element = fT.GetTypeId.myGetElement
                                                        If Not sType Is Nothing Then
                                                            If Not typedone Then
                                                                typedone = True
                                                                teditable = getWSIsEditable(sType.WorksetId)
                                                                If Not teditable Then
                                                                    s1 &= "Type Item " & sType.Name & " is currently not editable. Owner is " & getWSOwnerbyId(sType.WorksetId)
                                                                End If
                                                            End If
                                                            If teditable Then
                                                                Dim changeIt As Boolean = False
                                                                Dim createdVal As String = ""
                                                                Try
                                                                    createdVal = GetSetParVal(sType, paramname, temp(er1, j), , , , , , , changeIt)
                                                                Catch ex As Exception
                                                                    Debug.Print("ok")
                                                                End Try
                                                                If changeIt Then
                                                                    msg &= "-- Updated Type " & paramname.myWrap("""") & "{" & temp(er1, j) & "}"
                                                                Else
                                                                    If Not String.IsNullOrWhiteSpace(createdVal) And Not createdVal = temp(er1, j) Then
                                                                        msg &= "-- " & createdVal & " - " & paramname.myWrap("""") & "{" & temp(er1, j) & "}"
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                End Select
                                            End If
                                        End If
                                    Else
                                        ' Unprefixed headers are written to the element itself
                                        ' when its workset is editable. A returned text equal to
                                        ' the cell is not logged.
                                        If editable Then
                                            Dim changeIt As Boolean = False
                                            Dim createdVal As String = GetSetParVal(et, thisHead, temp(er1, j), , , , , , , changeIt)
                                            If changeIt Then
                                                msg &= "-- Updated " & thisHead.myWrap("""") & "{" & temp(er1, j) & "}"
                                            Else
                                                If Not String.IsNullOrWhiteSpace(createdVal) And Not createdVal = temp(er1, j) Then
                                                    msg &= "-- " & createdVal & " - " & thisHead.myWrap("""") & "{" & temp(er1, j) & "}"
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                            ' Each element's messages are added to functioname after "Update
                            ' result for" and the quoted name, which is family and type for
                            ' instances. "{" and "}" separate the parts shown in the final log
                            ' box.
                            If Not String.IsNullOrWhiteSpace(msg) Then
                                Dim fi As FamilyInstance = TryCast(et, FamilyInstance)
                                If Not fi Is Nothing Then
                                    functioname &= "Update result for " & (fi.Symbol.FamilyName & ":" & et.Name).myWrap("""") & "}" & msg
                                Else
                                    functioname &= "Update result for " & et.Name.myWrap("""") & "}" & msg
                                End If
                            End If
                        End If

                    End If
                ElseIf temp(uidPos, 0) = "Category" Then
                    If temp(er1, 0) Is Nothing Or temp(er1, 0) = "" Then
                        Continue For
                    Else
                        Dim cat As String = temp(er1, 0)
                        Dim tName As String = temp(er1, 1)
                        Dim tType As String = temp(er1, 2)
                        Dim et As ElementType
                        If temp(uidPos, 1) = "Family" Then
                            et = getFamilybyNameandType(tName, tType)
                        Else
                            et = getElementTypebyName(tType)
                        End If
                        If et Is Nothing Then
                            s1 &= "Unable to find item " & cat & "," & tName & ":" & tType & vbCrLf
                            Continue For
                        Else
                            ' A non-editable type is reported in s1 and the row is skipped.
                            If Not getWSIsEditable(et.WorksetId) Then
                                s1 &= "Item " & tName & " is currently not editable. Owner is " & getWSOwnerbyId(et.WorksetId)
                                Continue For
                            Else
                                Dim m1 As String = ""
                                For j = 2 To temp.GetUpperBound(1)
                                    Dim thisHead As String = temp(uidPos, j)
                                    If applyNull Or Not temp(er1, j) = "" Then
                                        Dim changeIt As Boolean = False
                                        ' In this mode only changed values are logged, and
                                        ' failures are not recorded.
                                        Dim createdVal As String = GetSetParVal(et, thisHead, temp(er1, j), , , , , , , changeIt)
                                        If changeIt Then
                                            m1 &= "-- Updated " & thisHead.myWrap("""") & "{" & temp(er1, j) & "}"
                                        End If
                                    End If
                                Next
                                If Not String.IsNullOrWhiteSpace(m1) Then
                                    functioname &= "Updated " & et.Name.myWrap("""") & "}" & m1
                                End If
                            End If
                        End If
                    End If
                ElseIf temp(uidPos, 0) = "Type" Then
                    If temp(er1, 0) Is Nothing Or temp(er1, 0) = "" Then
                        Continue For
                    Else
                        Dim cat As String = temp(er1, 0)
                        Dim tType As String = temp(er1, 1)
                        Dim et As ElementType = getElementTypebyName(tType, cat)
                        If et Is Nothing Then
                            s1 &= "Unable to find item ," & cat & ":" & tType & vbCrLf
                            Continue For
                        Else
                            getWSIsEditable(et.WorksetId)
                            If Not getWSIsEditable(et.WorksetId) Then
                                s1 &= "Item " & tType & " is currently not editable. Owner is " & getWSOwnerbyId(et.WorksetId) & vbCrLf
                                Continue For
                            Else
                                Dim m1 As String = ""
                                For j = 2 To temp.GetUpperBound(1)
                                    Dim thisHead As String = temp(uidPos, j)
                                    If applyNull Or Not temp(er1, j) = "" Then
                                        Dim changeIt As Boolean = False
                                        Dim createdVal As String = GetSetParVal(et, thisHead, temp(er1, j), , , , , , , changeIt)
                                        If changeIt Then
                                            m1 &= "-- Updated " & thisHead.myWrap("""") & "{" & temp(er1, j) & "}"
                                        End If
                                    End If
                                Next
                                If Not String.IsNullOrWhiteSpace(m1) Then
                                    functioname &= "Updated " & et.Name.myWrap("""") & "}" & m1
                                End If
                            End If
                        End If
                    End If
                End If
            End If
' Every row not left early by Continue For arrives here. Abort disposes the progress form, logs
' the abort and returns False without showing the collected results.
nextrow:
            If Abort Then
                formsI.Dispose()
                returnVal = False
                writelog("Aborted importMulti")
                GoTo completeMe
            End If
        Next

        ' The workset messages in s1 go to errorLog first. The update log is shown only when it
        ' has content, and that content decides the return value.
        formsI.Dispose()
        errorLog(s1, "ZentaDex Information")
        If String.IsNullOrWhiteSpace(functioname) Then
            MsgBox("Nothing requires updating.")
            returnVal = False
        Else
            advancedErrorlogbox(functioname, "Update Log", "OK", "{", "}", "Info 1{Info 2{Info 3", False, "IMPORT EXPORT ANYTHING", False, 2.0, 0, 0, Nothing, True, True, Nothing, True, True, True, "ImportLog", False, False, Nothing, False, Nothing, False)
            returnVal = True
        End If
completeMe:
        Return returnVal

    End Function
    ''' <summary>
    ''' Returns the first element type whose name matches fType and whose family name matches fName,
    ''' ignoring case, or Nothing.
    ''' </summary>
    Private Function getFamilyType(fName As String, fType As String, Optional fCat As String = "") As FamilySymbol
        'returns the family of item with name fname & type fType, returns nothing if name not found
        Dim d1 As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).WhereElementIsElementType.ToElements()
        If d1.Count = 0 Then
            Return Nothing
        Else
            For Each item As Element In d1
                If item.Name.ToLower.Equals(fType.ToLower) Then
                    Dim fs As FamilySymbol = CType(item, FamilySymbol)
                    If fs.Family.Name.ToLower.Equals(fName.ToLower) Then
                        Return fs
                    End If
                End If
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Matches the name ignoring case, after stripQuote. eleType "NA" accepts any class; otherwise
    ''' the element's runtime class name must equal it exactly. The first match in collector order
    ''' is returned, or Nothing.
    ''' </summary>
    Public Shared Function getElementTypebyName(ByVal typeName As String, _
                                 Optional eleType As String = "NA") As Autodesk.Revit.DB.ElementType
        'returns the type of item with name typeName and optional type eleType, returns nothing if name not found
        Dim d1 As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).WhereElementIsElementType.ToElements()

        If d1.Count = 0 Then
            Return Nothing
        Else
            For Each item As Element In d1
                If item.Name.ToLower.Equals(stripQuote(typeName).ToLower) Then
                    If item.GetType.Name = eleType Or eleType = "NA" Then
                        Return item
                    End If
                End If
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Distinct runtime classes of element types that have no category, sorted by class name with
    ''' CompareStrings. Returns Nothing when the document has no element types. main lists their
    ''' names for the type export.
    ''' </summary>
    Public Shared Function getAllTypesofNoCategory() As IEnumerable(Of Type)
        Dim d1 As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).WhereElementIsElementType.ToElements()
        Dim t As IList(Of Type) = New List(Of Type)
        If d1.Count = 0 Then
            Return Nothing
        Else
            For Each item As Element In d1
                Dim thisType As System.Type = item.GetType
                If Not t.Contains(thisType) And item.Category Is Nothing Then
                    t.Add(thisType)
                End If
            Next
            Return t.OrderBy(Function(a) a.Name, New CompareStrings)
        End If
    End Function

End Class
