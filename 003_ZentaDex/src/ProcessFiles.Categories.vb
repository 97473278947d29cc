' Drives category and subcategory edits in Revit family documents from the updCatVals string
' table, reprocesses nested families, and builds a parameter control spreadsheet. updCats first
' lets createFamilyScats add missing subcategories. It then passes each matching row to
' updateCatVals, which recolours and re-materials the category, or renames or empties and deletes
' it; a True result makes updCats re-read the category set. catByName resolves "Parent : Sub"
' names for all of these, and progress and failures accumulate in the shared errlogString,
' indented by errFiller. parSort turns a scanned CSV into a deduplicated control file that
' openParsFile shows in a form or the default application.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Partial Public Class ProcessFiles
    Implements IExternalCommand
    ''' <summary>
    ''' Applies row ml of updCatVals to famcat. A blank Move Items cell means edit the category in
    ''' place. Otherwise the source subcategory named in column 2 is renamed to the Move Items name,
    ''' or its elements are moved into that target and the source is deleted. True tells updCats to
    ''' rebuild its category set.
    ''' </summary>
    Private Function updateCatVals(ByVal famcat As Category, ByVal ml As Integer, localDoc As Document, ByRef catSet As CategorySet) As Boolean
        Dim deletedIds As List(Of ElementId)
        ' Column positions are looked up by header text on every call; a Line lookup result of -1
        ' means there is no line-pattern column, and the pattern step is then skipped.
        newNameIndex = getIndexOfColumn("Move Items", updCatVals, 0, False)
        matIndex = getIndexOfColumn("Material", updCatVals, 0, True)
        linepattIndex = getIndexOfColumn("Line", updCatVals, 0, False)
        Dim itemCount As Long
        Dim moveItems As Boolean
        If String.IsNullOrWhiteSpace(updCatVals(ml, newNameIndex)) Then
            errlogString = errlogString & errFiller & "Updating Category: " & famcat.Name & vbCrLf
            ' Columns 3 to 5 hold the colour parts and 6 to 7 the two line weights at fixed
            ' positions, unlike Material and Line, which are found by header.
            assRGB(localDoc, famcat, updCatVals(ml, 3), updCatVals(ml, 4), updCatVals(ml, 5))
            assLineWeights(localDoc, famcat, updCatVals(ml, 6), updCatVals(ml, 7))
            If Not linepattIndex = -1 Then assLinePattern(localDoc, famcat, updCatVals(ml, linepattIndex))
            ' Material text of "None" or blank means the category should end up with no material.
            If updCatVals(ml, matIndex) <> "None" And updCatVals(ml, matIndex) <> "" Then
                If Not famcat.Material Is Nothing Then
                    ' The comparison ignores case, so "concrete" in the table does not reassign a
                    ' category already using "Concrete".
                    If famcat.Material.Name.ToLower <> updCatVals(ml, matIndex).ToLower Then
                        famcat.Material = getsetMat(updCatVals(ml, matIndex), localDoc, True)
                    End If
                Else
                    ' A failed assignment here is logged and the row continues.
                    Try
                        famcat.Material = getsetMat(updCatVals(ml, matIndex), localDoc, True)
                    Catch ex As Exception
                        errlogString = errlogString & errFiller & "Unable to assign material " & updCatVals(ml, matIndex) & " to " & famcat.Name & vbCrLf
                    End Try
                End If
            Else
                If Not famcat.Material Is Nothing Then
                    ' Clearing the material can throw; the failure goes to the running log, the
                    ' failed log and the manual-edit file so it can be handled by hand.
                    Try
                        famcat.Material = Nothing
                    Catch ex As Exception
                        errlogString = errlogString & errFiller & "Unable to set category " & famcat.Name & " material to nothing. This is an API limitation." & vbCrLf
                        failedlogString = failedlogString & localDoc.Title & ": Failure : Unable to set category " & famcat.Name & " material to nothing. This is an API limitation." & vbCrLf
                        writelog(MYactiveDoc.doc.PathName & "," & localDoc.Title & ",Unable to set category " & famcat.Name & " material to nothing.", manualEditFile, False, False, False, False, False, False)
                    End Try
                End If
            End If
        Else
            Dim newCat As Category
            Dim oldCat As Category
            ' newCat is the source named in column 2 that may be renamed, emptied or deleted;
            ' oldCat becomes the destination named in Move Items.
            newCat = catByName(updCatVals(ml, 2), catSet)
            If newCat Is Nothing Then
                ' When the source is absent, a column 0 value of 0 ends with False; otherwise the
                ' destination is fetched through getFamilyCat with the row passed along, and True
                ' is returned.
                If updCatVals(ml, 0) = 0 Then
                    updateCatVals = False
                Else
                    oldCat = getFamilyCat(updCatVals(ml, 1), updCatVals(ml, newNameIndex), updCatVals, ml, localDoc)
                    updateCatVals = True
                End If
            Else
                newCat = getFamilyCat(updCatVals(ml, 1), updCatVals(ml, 2), Nothing, 0, localDoc)
                ' oldCat has not been assigned on this path, so renaming the source to the Move
                ' Items name is always tried first.
                If oldCat Is Nothing Then
                    Dim result As Boolean
                    result = renameCategory(newCat, updCatVals(ml, newNameIndex), localDoc)
                    ' For a "Parent : Sub" source, the log and the destination lookup use column
                    ' 2; otherwise they use column 1.
                    If updCatVals(ml, 2).Contains(":") Then
                        If result Then errlogString = errlogString & errFiller & "Renamed " & updCatVals(ml, 2) & " to " & updCatVals(ml, newNameIndex) & vbCrLf
                        oldCat = getFamilyCat(updCatVals(ml, 2), updCatVals(ml, newNameIndex), updCatVals, ml, localDoc)
                    Else
                        If result Then errlogString = errlogString & errFiller & "Renamed " & updCatVals(ml, 1) & " to " & updCatVals(ml, newNameIndex) & vbCrLf
                        oldCat = getFamilyCat(updCatVals(ml, 1), updCatVals(ml, newNameIndex), updCatVals, ml, localDoc)
                    End If
                    ' A successful rename finishes the row; the move and delete below run only
                    ' when renameCategory returns False.
                    If result Then
                        updateCatVals = True
                        Exit Function
                    End If
                End If
                moveItems = False
                ' Elements are moved before the source is deleted; itemCount is how many moved,
                ' and only a positive count is logged.
                itemCount = moveElementsFromCat1toCat2(newCat, oldCat, localDoc)
                If itemCount > 0 Then
                    errlogString = errlogString & errFiller & itemCount & " items moved from " & newCat.Name & " to " & oldCat.Name & vbCrLf
                    moveItems = True
                Else
                    If Not newCat Is Nothing Then
                        moveItems = False
                    Else
                        moveItems = False
                    End If
                End If
                If Not newCat Is Nothing Then
                    ' Only positive ids are deleted, since built-in Revit categories carry
                    ' negative ids and cannot be removed.
                    If newCat.Id.IntegerValue > 0 Then
                        Dim str As String = newCat.Name
                        ' The delete runs in its own sub-transaction inside the caller's open
                        ' transaction; any exception is swallowed and judged by the check after
                        ' commit.
                        Dim subtrans As New Autodesk.Revit.DB.SubTransaction(localDoc)
                        subtrans.Start()
                        Dim catId As ElementId = newCat.Id
                        Try
                            deletedIds = localDoc.Delete(newCat.Id)
                        Catch ex As Exception

                        End Try
                        subtrans.Commit()
                        Dim ele As Element
                        ele = localDoc.GetElement(catId)
                        ' Deletion counts as failed if Delete threw, leaving deletedIds Nothing,
                        ' or if the id still resolves to an element. Both outcomes return True so
                        ' the caller refreshes its set.
                        If deletedIds Is Nothing Or Not ele Is Nothing Then
                            errlogString = errlogString & errFiller & "Subcategory: WARNING: Unable to delete: " & str & vbCrLf
                            writelog(MYactiveDoc.doc.PathName & "," & localDoc.Title & ",Unable to delete subcategory " & str, manualEditFile, False, False, False, False, False, False)
                            failedlogString = failedlogString & localDoc.Title & " Subcategory: WARNING: Failed to delete: " & str & vbCrLf
                            Return True
                        Else
                            errlogString = errlogString & errFiller & "Deleted " & str
                            If moveItems Then
                                errlogString = errlogString & " after items moved to " & oldCat.Name & vbCrLf
                            Else
                                errlogString = errlogString & vbCrLf
                            End If
                            Return True
                        End If
                    End If
                End If
            End If
        End If
        ' Returns the value set by a branch above, or False when none set it, as on the in-place
        ' path.
        Return updateCatVals
    End Function
    ''' <summary>
    ''' Purges unused families, then opens each editable family loaded in localdoc, applies
    ''' processes to it in its own transaction and loads it back with
    ''' ArFamilyLoadOptionsOverwritePars. Returns True when at least one load succeeded.
    ''' </summary>
    Private Function FindFamilies(localdoc As Document) As Boolean
        deleteUnusedFamilies(localdoc)
        Dim filter As New ElementClassFilter(GetType(Family))
        Dim collector As New FilteredElementCollector(localdoc)
        collector.WherePasses(filter)
        Dim families As ICollection(Of Element) = collector.ToElements()
        Dim localFamily As Autodesk.Revit.DB.Family
        Dim fam As Document = localdoc
        Dim famcount As Integer = 0
        ' Revit's EditFamily cannot be called while the host document is modifiable, so the host
        ' transaction is stopped before the loop, and again inside it whenever the document is
        ' still modifiable.
        transStop(False, False, False)
        errlogString = errlogString & errFiller & errFiller & "Processing nested families commenced" & vbCrLf
        For Each localFamily In families
            If Not localFamily.IsEditable Then

            Else
                If fam.IsModifiable Then
                    transStop(True, False, False)
                End If
                Dim famDoc As Document = fam.EditFamily(localFamily)
                ' A family document whose owner family has an empty name is opened and closed
                ' without processing.
                If Not famDoc.OwnerFamily.Name = "" Then
                    Dim hold As String = errFiller
                    errlogString = errlogString & errFiller & "Nested Family: " & famDoc.Title & vbCrLf
                    ' Doubling errFiller deepens the log indent for this family's messages; hold
                    ' restores it afterwards, even after a failed load.
                    errFiller = errFiller & errFiller

                    Dim trans As New Transaction(famDoc, famDoc.Title)
                    trans.Start()

                    processes(famDoc, True, False)
                    trans.Commit()

                    Dim loadOpts As New ArFamilyLoadOptionsOverwritePars
                    ' A host transaction wraps the load. A load error is logged with its stack
                    ' trace, and the loop moves on without counting that family.
                    transStart("ZentaDex", False)
                    Try
                        famDoc.LoadFamily(fam, loadOpts)
                        famcount = famcount + 1
                    Catch ex As Exception
                        errlogString = errlogString & ex.Message & vbCrLf & ex.StackTrace & vbCrLf
                    End Try
                    transStop(False, False, False)
                    errFiller = hold
                End If
                ' The family document is closed unsaved; its changes reach the host only through
                ' LoadFamily.
                famDoc.Close(False)
            End If
        Next
        ' A host transaction is started again so the caller resumes with one open, whatever the
        ' count.
        transStart("ZentaDex", False)
        If famcount > 0 Then
            FindFamilies = True
        Else
            errlogString = errlogString & errFiller & errFiller & "Nested Families: None found" & vbCrLf
            errlogString = errlogString & errFiller & errFiller & "Processing nested families completed" & vbCrLf
            Return False
        End If
    End Function
    ''' <summary>
    ''' Applies the category table to the family in localDoc. Subcategories are created first and
    ''' the set is re-read so rows can refer to names just created.
    ''' </summary>
    Private Function updCats(ByRef localDoc As Document, refdoc As String)
        Dim catSet As CategorySet
        catSet = newGetAllFamilyCats(localDoc)
        Dim Msg As String
        Dim ctg As Category
        Msg = ""
        For Each ctg In catSet
            Msg = Msg & ctg.Name & vbCrLf
        Next
        Dim catcount As Integer
        Dim exempcat As Category
        catcount = 0
        exempcat = localDoc.OwnerFamily.FamilyCategory
        createFamilyScats(localDoc, updCatVals, catSet)
        catSet = newGetAllFamilyCats(localDoc)
        ' The loop starts at row 1, so row 0 of updCatVals is never applied as a category row.
        For i As Integer = 1 To updCatVals.GetUpperBound(0)
            Dim updCat As String = updCatVals(i, 1)
            ' "all" in column 1 maps the row to this family's own category.
            If updCat.ToLower = "all" Then
                updCat = exempcat.Name
            End If
            ' A row applies when its category is the family category, or, for a Detail Items
            ' family, when column 1 equals refdoc.
            If updCat = exempcat.Name Or (refdoc = updCat And exempcat.Name = "Detail Items") Then
                Dim updSubCat As String = updCatVals(i, 2)
                ' A blank subcategory cell targets the family category itself.
                If String.IsNullOrEmpty(updSubCat) Then
                    updSubCat = updCat
                End If
                Dim famcat As Category
                If updSubCat = updCat Then
                    famcat = exempcat
                Else
                    famcat = catByName(updSubCat, catSet)
                End If
                ' A row whose subcategory is not found is skipped and not counted; catcount counts
                ' rows handed to updateCatVals, not rows that changed anything.
                If Not famcat Is Nothing Then
                    ' True means categories may have been renamed or deleted, so the set is
                    ' rebuilt before the next row looks names up.
                    If updateCatVals(famcat, i, localDoc, catSet) Then
                        catSet = newGetAllFamilyCats(localDoc)
                        For Each ctg In catSet
                            Msg = Msg & ctg.Name & vbCrLf
                        Next
                    End If
                    catcount = catcount + 1
                End If
            End If
        Next
        If catcount > 0 Then errlogString = errlogString & errFiller & "Updated " & catcount & " categories" & vbCrLf
    End Function
    ''' <summary>
    ''' Finds a category by "Parent : Sub" or plain name; both halves are trimmed. "Doors : Frame"
    ''' gives cat "Doors" and subCat "Frame" and matches a Frame subcategory under Doors. "Doors"
    ''' matches the top-level Doors. Comparisons are case-sensitive, the first match wins, text
    ''' after a second colon is ignored, and no match gives Nothing.
    ''' </summary>
    Public Shared Function catByName(input As String, catSet As CategorySet) As Category
        catByName = Nothing
        Dim cat As String = Nothing
        Dim subCat As String = Nothing

        If input.Contains(":") Then
            Dim res As String() = input.Split(New Char() {":"c})
            res(0) = res(0).Trim
            res(1) = res(1).Trim
            cat = res(0)
            subCat = res(1)
        Else
            cat = input
            subCat = input
        End If
        For Each ctg As Category In catSet
            ' A top-level category matches only when both halves are equal, that is, when the
            ' input had no colon or repeated one name on both sides.
            If ctg.Parent Is Nothing Then
                If ctg.Name = subCat And cat = subCat Then
                    catByName = ctg
                    Exit For
                End If
            Else
                If ctg.Parent.Name = cat And ctg.Name = subCat Then
                    catByName = ctg
                    Exit For
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Creates the subcategories requested by rows of obj that are flagged 1 in column 0, applying
    ''' colour, line weights and material to each. Creation failures are logged per row, and the
    ''' function returns True regardless.
    ''' </summary>
    Public Shared Function createFamilyScats(ByRef localDoc As Document, ByRef obj(,) As String, catset As CategorySet) As Boolean
        Dim base As Category = localDoc.OwnerFamily.FamilyCategory
        Dim res As String()
        Dim newCat As Category
        For cats As Integer = LBound(obj) To UBound(obj)
            ' base is reset for each row because a "Parent : Sub" row may redirect it to another
            ' category.
            base = localDoc.OwnerFamily.FamilyCategory

            Dim cat As String = obj(cats, 1)
            Dim subCat As String = obj(cats, 2)
            Dim subCat2 As String = obj(cats, 2)
            ' For "Parent : Sub" rows, the untrimmed parent half is resolved through catByName
            ' when it is not the family category. An unresolved parent skips the row, and subCat2
            ' takes the trimmed child name used for creation.
            If subCat.Contains(":") Then
                res = subCat.Split(New Char() {":"c})
                If Not base.Name = res(0) Then
                    base = catByName(res(0), catset)
                End If
                If base Is Nothing Then
                    Continue For
                End If
                cat = res(0)
                subCat2 = res(1).Trim
            End If

            ' "all" and "multiplecategories" in column 1 accept any base.
            If cat = base.Name Or (cat.ToLower = "all" Or cat.ToLower = "multiplecategories") Then
                ' catset is not refreshed inside this loop, so a second row naming the same new
                ' subcategory also attempts creation, and that attempt's exception is logged.
                If obj(cats, 0) = 1 And catByName(subCat, catset) Is Nothing Then
                    If String.IsNullOrEmpty(obj(cats, 12)) Then
                        errlogString = errlogString & errFiller & "Creating category " & subCat & " in " & localDoc.Title & vbCrLf
                        Try
                            ' An exception from any step is logged and the loop continues; a
                            ' failure after NewSubcategory leaves the subcategory created but only
                            ' partly set.
                            newCat = localDoc.Settings.Categories.NewSubcategory(base, subCat2)
                            assRGB(localDoc, newCat, obj(cats, 3), obj(cats, 4), obj(cats, 5))
                            assLineWeights(localDoc, newCat, obj(cats, 6), obj(cats, 7))
                            ' matIndex is read here, not computed; within updCats this runs before
                            ' any updateCatVals call of that pass, so it holds the value left by
                            ' an earlier call.
                            Dim str As String = obj(cats, matIndex)
                            If Not (str.ToLower.Equals("none") Or str.ToLower.Equals("nothing") Or str.Equals("")) Then
                                newCat.Material = getsetMat(obj(cats, matIndex), localDoc, True)
                            End If
                        Catch ex As Exception
                            errlogString = errlogString & ex.Message & ex.StackTrace & vbCrLf
                        End Try
                    Else
                        ' When column 12 is filled, that name drives the existence check and the
                        ' log message, while the created subcategory is still named from subCat2.
                        subCat = obj(cats, 12)
                        If catByName(subCat, catset) Is Nothing Then
                            errlogString = errlogString & errFiller & "Creating category " & subCat & " in " & localDoc.Title & vbCrLf
                            Try
                                newCat = localDoc.Settings.Categories.NewSubcategory(base, subCat2)
                                assRGB(localDoc, newCat, obj(cats, 3), obj(cats, 4), obj(cats, 5))
                                assLineWeights(localDoc, newCat, obj(cats, 6), obj(cats, 7))
                                Dim str As String = obj(cats, matIndex)
                                If Not (str.ToLower.Equals("none") Or str.ToLower.Equals("nothing") Or str.Equals("")) Then
                                    newCat.Material = getsetMat(obj(cats, matIndex), localDoc, True)
                                End If
                            Catch ex As Exception
                                errlogString = errlogString & ex.Message & ex.StackTrace & vbCrLf
                            End Try
                        End If
                    End If
                End If
            End If
        Next
        Return True
    End Function
    Shared Function stripVBCRLF(ByVal str As String) As String
        ' Trim removes every leading and trailing white-space character, CR and LF included, but
        ' leaves inner line breaks.
        stripVBCRLF = str.Trim
    End Function
    ''' <summary>
    ''' Builds the parameter control file from the scanned CSV fname, or reuses an existing one as
    ''' the user chooses, then opens it. Returns False on any cancel, missing data or failure.
    ''' </summary>
    Shared Function parSort(fname As String) As Boolean
        If Not System.IO.File.Exists(fname) Then
            TaskDialog.Show("Open Excel File", "File does not exist. You must first scan family files.")
            Return False
        End If
        Dim data(,), tdf As String

        tdf = cntrlDirectory & excelFileName("exiPars")
        If System.IO.File.Exists(tdf) Then
            ' With an existing control file the user chooses: 2 opens it in the form, 1 falls
            ' through to regenerate it, 3 opens it in the default application, and anything else
            ' cancels.
            Select Case getOpenRegenResponse(True, True)
                Case 2
                    Return openParsFile(tdf, 2)
                Case 1
                    ' Regenerate the file below
                Case 3
                    openFileInDefApp(tdf, False, False)
                    Return True
                Case Else
                    Return False
            End Select
        End If
        Try
            ' File.Delete does nothing for a missing file, so only a locked or protected file
            ' fails here, and that aborts regeneration.
            System.IO.File.Delete(tdf)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        Dim retried As Boolean = False
        Dim data2(,) As String = ExcelReadCSV(fname, 0, 0, False, 2, "Detailed Type", retried)
        ' When the reader reports retried, nothing is generated and the function ends with its
        ' default False.
        If retried Then
        Else
            If data2 Is Nothing Then
                MsgBox("No Detailed Type Information found. Try scanning at a more detailed level.")
                Return False
            End If

            Dim hash As System.Collections.SortedList
            hash = New System.Collections.SortedList
            Dim count As Integer = 0
            Dim tmp As String
            Dim tdr As String
            Dim delim As String = "{"

            Try
                For i As Integer = 0 To UBound(data2)

                    ' Only Detailed Type rows with a parameter type in column 7 are used.
                    If data2(i, 2) = "Detailed Type" And Not data2(i, 7) = "" Then
                        If data2(i, 7) = "Text" Then
                            ' Each output row has 15 "{"-separated fields matching the header
                            ' built below. Source columns 1, 5, 7, 4, 11 and 8 fill Family Type,
                            ' Parameter Name, Parameter Type, Project/Shared, Group and Is
                            ' Instance, and the remaining fields stay blank. Change Case is "No
                            ' Change" for Text parameters and "NA" otherwise.
                            tmp = "No Change" & delim & data2(i, 1) & delim & data2(i, 5) & delim & delim & data2(i, 7) & delim & data2(i, 4) & delim & data2(i, 11) & delim & data2(i, 8) & delim & delim & delim & delim & delim & delim & delim & "No Change"
                            ' The key joins family type, name, type and project/shared without a
                            ' separator. The first row for a key wins, and SortedList keeps the
                            ' output ordered by key.
                            If Not hash.ContainsKey(data2(i, 1) & data2(i, 5) & data2(i, 7) & data2(i, 4)) Then
                                hash.Add(data2(i, 1) & data2(i, 5) & data2(i, 7) & data2(i, 4), tmp)
                                count = count + 1

                            End If
                        Else
                            tmp = "No Change" & delim & data2(i, 1) & delim & data2(i, 5) & delim & delim & data2(i, 7) & delim & data2(i, 4) & delim & data2(i, 11) & delim & data2(i, 8) & delim & delim & delim & delim & delim & delim & delim & "NA"
                            If Not hash.ContainsKey(data2(i, 1) & data2(i, 5) & data2(i, 7) & data2(i, 4)) Then
                                hash.Add(data2(i, 1) & data2(i, 5) & data2(i, 7) & data2(i, 4), tmp)
                                count = count + 1

                            End If
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
            ' An exception in the scan stops it but keeps rows already added, so this count
            ' decides whether anything is written.
            If count = 0 Then
                MsgBox("No parameters found. Try rescanning at a higher detail level.")
                Return False
            End If
            tdr = "No Change/Update/Rename/Replace/Add/Rename and Add/Replace and Add/Delete" & delim & "Family Type" & delim & "Parameter Name" & delim & "Blank" & delim & "Parameter Type" & delim & "Parameter Project/Shared" & delim & "Parameter Group" & delim & "Is Instance" & delim & "Name for Rename/Replace operation" & delim & "Blank" & delim & "Project/Shared" & delim & "New Group" & delim & "Is Instance" & delim & "New Value" & delim & "Change Case" & vbCrLf

            For i As Integer = 0 To hash.Count - 1
                tdr = tdr & hash.GetByIndex(i).ToString & vbCrLf
            Next

            ' Double quotes are stripped from the whole text before it is split into rows on
            ' vbCrLf and columns on "{".
            data = stringToArray(tdr.Replace("""", ""), False, vbCrLf, delim, -1, -1)
            ExcelWrite(tdf, data, Nothing, True, False, False, Nothing, False, False, True, Nothing, False, False, ":")
            ' Passing -1 makes openParsFile ask the user again how to open the new file.
            Return openParsFile(tdf, -1)
        End If
    End Function

    ''' <summary>
    ''' Opens a control file the way openOption says, or asks the user when it is -1. Option 2 shows
    ''' sharedParsForm modally and returns True only on OK. Option 3 hands the file to the default
    ''' application, and any other choice returns False.
    ''' </summary>
    Shared Function openParsFile(controlFile As String, Optional openOption As Integer = -1) As Boolean
        Dim openParOption As Integer
        openParOption = openOption
        If openOption = -1 Then
            openParOption = getOpenRegenResponse(False, True)
        End If
        If openParOption = 2 Then
            Dim f As sharedParsForm
            f = New sharedParsForm(controlFile, tbSharedParFile)
            Dim dr As System.Windows.Forms.DialogResult = f.ShowDialog()
            ' The dialog result is captured before Dispose, so disposing the form does not affect
            ' the returned value.
            f.Dispose()

            If System.Windows.Forms.DialogResult.OK = dr Then
                Return True
            Else
                Return False
            End If
        ElseIf openParOption = 3 Then
            Return openFileInDefApp(controlFile, False, False)
        Else
            Return False
        End If
    End Function
End Class
