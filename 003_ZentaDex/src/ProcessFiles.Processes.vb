' Runs the per-family batch steps on a Revit family document and handles the families nested
' inside it. processes is the main entry. It stops on a self-nested family and removes unused
' families. Unless cbDis is set, it then runs each enabled step in a fixed order: seed-view and
' type-image creation, preview icon, purge, units, materials, parameters, text, nested renaming,
' and nested category update or save; the reporting steps come last. Progress and errors are
' appended to the shared errlogString and indented by the shared errFiller, which the nested
' recursion doubles at each level and restores afterwards. Several steps close the running
' transaction with transStop and reopen it with transStart around work that opens other documents
' or changes the active view, so each pair must stay balanced.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture

Partial Public Class ProcessFiles
    Implements Autodesk.Revit.UI.IExternalCommand

    ''' <summary>
    ''' Base folder for processed nested families. processNested appends "Nested Families" to it
    ''' directly, so the value must end with a path separator.
    ''' </summary>
    Public Shared familyDir As String

#If False Then
    Dim cb3d, cbDet1, cbDet2, cbDet4, cbUpdCats,
        cbSaveNested, cbMatDel, cbMetric, cbimperial, cbRenMat As Boolean, tb3dView As String,
        cbrenNest, cbRepText, cbRenPar, cbRenParFileExists, cbSortAscending, cbSortByList As Boolean, cbResolveNames As CheckState, cbText, cbBuildTextname, cbDis As Boolean

    Public Shared errFiller, manualEditFile, harvestedParsFile As String,
        viewDoc As Document
#End If

    ''' <summary>
    ''' Returns False only when the document contains a self-nested family; every other path returns
    ''' True, whatever the individual steps logged. doc defaults to fdoc_shared. noReport suppresses
    ''' the reporting block, and processingCurrent skips the final setImageViewType call on the
    ''' first seed view.
    ''' </summary>
    Private Function processes(Optional doc As Document = Nothing, Optional noReport As Boolean = False, Optional processingCurrent As Boolean = False) As Boolean

        If doc Is Nothing Then doc = fdoc_shared

        'abort if self-nested family detected

        If hasRecursiveFamily(doc, True) Then
            errlogString += errFiller & "ERROR: Self Nested Family: " & doc.PathName
            ' Records path, title and file name as one comma-separated line in manualEditFile so
            ' the file can be handled by hand.
            writelog(doc.PathName & "," & doc.Title & ",Self nested family " & getFileNameOrPath(doc.PathName, False, True), manualEditFile, False, False, False, False, False, False)
            Return False
        End If

        'remove unused families so that type catalog etc dont process them
        deleteUnusedFamilies(doc)

        'counter for failed transaction commits
        tries = 0

        'check and populate view resolutions

        If Not cbDis Then

            ' View creation is driven by the seed document. Each view that getViewsByName returns
            ' for "New" is duplicated into doc, and the kind of view made depends on the marker in
            ' its name.
            If viewDoc IsNot Nothing Then
                Dim views As List(Of Autodesk.Revit.DB.View) = getViewsByName("New", viewDoc, ViewType.Undefined, True)

                If views Is Nothing OrElse views.Count = 0 Then
                    errlogString += errFiller & "ViewSeed file contains no 'New' views for processing" & vbNewLine
                Else

                    ' Kept for the call after the loop, which passes it to setImageViewType with a
                    ' "dummy" suffix.
                    Dim firstView As Autodesk.Revit.DB.View = views.First

                    'start creating views
                    For Each viewitem As Autodesk.Revit.DB.View In views
                        Dim imgView As Autodesk.Revit.DB.View = Nothing
                        ' Defaults of 200 pixels and 72 DPI apply unless the view name carries
                        ' _PIX or _DPI tokens.
                        Dim imgRes As Integer = 200
                        Dim levTyp As Autodesk.Revit.DB.ImageResolution = ImageResolution.DPI_72
                        Dim levPix As String = ""
                        Dim levDpi As String = ""
                        Dim viewname As String = viewitem.Name

                        'scan view name for special property definitions
                        If viewname.Contains("_PIX") Then
                            ' Example: for "NewTypeImageFamily_PIX400_DPI300_", workString is
                            ' "PIX400_DPI300_" and pos1 is 6. The first six characters are
                            ' "PIX400", and dropping the first three leaves 400, so levPix becomes
                            ' "_PIX400_".
                            Dim pos0 As Integer = viewname.IndexOf("_PIX")
                            Dim workString As String = viewname.Substring(pos0 + 1)
                            Dim pos1 As Integer = workString.IndexOf("_")
                            ' The token must be followed by an underscore and hold only digits;
                            ' otherwise IndexOf gives -1 or CInt cannot convert the text.
                            imgRes = CInt(workString.Substring(0, pos1).Substring(3))
                            levPix = "_PIX" & imgRes.ToString & "_"
                        End If

                        If viewname.Contains("_DPI") Then
                            Dim pos0 As Integer = viewname.IndexOf("_DPI")
                            Dim workString As String = viewname.Substring(pos0 + 1)
                            Dim pos1 As Integer = workString.IndexOf("_")
                            Dim dpivalue As String = workString.Substring(0, pos1).Substring(3)

                            ' A value other than 72, 150, 300 or 600 leaves the 72 DPI default in
                            ' place, while levDpi still puts the written value into the new view's
                            ' name.
                            Select Case dpivalue
                                Case "72"
                                    levTyp = ImageResolution.DPI_72
                                Case "150"
                                    levTyp = ImageResolution.DPI_150
                                Case "300"
                                    levTyp = ImageResolution.DPI_300
                                Case "600"
                                    levTyp = ImageResolution.DPI_600
                            End Select
                            levDpi = "_DPI" & dpivalue.ToString & "_"
                        End If


                        ' Markers are tested in this order, so a name containing NewIcon is
                        ' treated as an icon even if it also holds another marker. Names with none
                        ' of the markers get a plain duplicate.
                        If viewitem.Name.Contains("NewIcon") Then
                            'duplicate to create a new icon view.
                            imgView = duplicateFamilyViews(viewitem, doc, ViewDuplicateOption.Duplicate, "NewIcon")
                            If imgView IsNot Nothing Then
                                setPreviewIcon(imgView)
                                errlogString += errFiller & "Created new Icon view '" & imgView.Name & "'" & vbNewLine
                            End If
                        ElseIf viewitem.Name.Contains("NewTypeImageFamily") Then
                            ' The suffix joins both tokens and collapses the doubled underscore:
                            ' "_PIX400_" & "_DPI300_" becomes "_PIX400_DPI300_".
                            imgView = duplicateFamilyViews(viewitem, doc, ViewDuplicateOption.Duplicate, "NewTypeImageFamily" & (levPix & levDpi).Replace("__", "_"))

                            If imgView IsNot Nothing Then
                                errlogString += errFiller & "Created new single TypeImage view for all family types '" & imgView.Name & "'" & vbNewLine
                                ' Family parameter looked up from a built-in parameter id. Each
                                ' type's value is set to the id of the generated image.
                                Dim fp As FamilyParameter = imgView.Document.FamilyManager.Parameter(CType(-1152384, BuiltInParameter))
                                Dim types As FamilyTypeSet = imgView.Document.FamilyManager.Types

                                'set type image per type in the family
                                Dim al As ImageType = setImageViewType(imgView, "", levTyp, imgRes)

                                Dim fsi As FamilyTypeSetIterator = types.ForwardIterator
                                ' Reset places the iterator before the first type, so MoveNext
                                ' visits each type once. Making a type current is what directs
                                ' FamilyManager.Set to that type's value.
                                fsi.Reset()
                                While fsi.MoveNext
                                    imgView.Document.FamilyManager.CurrentType = fsi.Current
                                    If al IsNot Nothing Then imgView.Document.FamilyManager.Set(fp, al.Id)
                                End While
                            End If
                        ElseIf viewitem.Name.Contains("NewTypeImageMulti") Then
                            imgView = duplicateFamilyViews(viewitem, doc, ViewDuplicateOption.Duplicate, "NewTypeImageMulti" & (levPix & levDpi).Replace("__", "_"))

                            If imgView IsNot Nothing Then
                                errlogString += errFiller & "Created new images for all types in family using '" & imgView.Name & "'" & vbNewLine
                                Dim fp As FamilyParameter = imgView.Document.FamilyManager.Parameter(CType(-1152384, BuiltInParameter))
                                Dim fsi As FamilyTypeSetIterator = imgView.Document.FamilyManager.Types.ForwardIterator
                                fsi.Reset()
                                ' Unlike the single-image branch, this makes a separate image for
                                ' each type. The image name gets "-" plus the type name, so images
                                ' for different types do not collide.
                                While fsi.MoveNext

                                    imgView.Document.FamilyManager.CurrentType = fsi.Current
                                    openView(imgView.Id, New UIDocument(imgView.Document), "", False)
                                    ' The running transaction is closed before the view is opened
                                    ' and activated. A new one is started before the image is
                                    ' created and assigned, because FamilyManager.Set needs an
                                    ' open transaction.
                                    transStop(True, False, False)

                                    Dim uidoc As New UIDocument(imgView.Document)
                                    ' A failed view change request is ignored, and the image is
                                    ' still attempted.
                                    Try
                                        uidoc.RequestViewChange(imgView)
                                    Catch ex As Exception
                                    End Try
                                    transStart("ZentaDex", False)

                                    Dim al As ImageType = setImageViewType(imgView, "-" & imgView.Document.FamilyManager.CurrentType.Name, levTyp, imgRes)

                                    If al IsNot Nothing Then
                                        imgView.Document.FamilyManager.Set(fp, al.Id)

                                        errlogString += errFiller & "Assigned Type Image " & imgView.Name & ", " & imgView.Document.FamilyManager.CurrentType.Name & vbNewLine
                                    Else
                                        errlogString += errFiller & "FAILED to create Type Image " & imgView.Name & ", " & imgView.Document.FamilyManager.CurrentType.Name & vbNewLine
                                    End If

                                End While
                            End If
                        Else
                            'duplicate to create a new pic view
                            imgView = duplicateFamilyViews(viewitem, doc, ViewDuplicateOption.Duplicate, "New")
                            If imgView IsNot Nothing Then
                                errlogString += errFiller & "Created new view for family '" & imgView.Name & "'" & vbNewLine
                            End If
                        End If
                    Next

                    If Not processingCurrent Then
                        'set scheduled views to processed state
                        setImageViewType(firstView, "dummy", ImageResolution.DPI_72, 200)
                    End If
                End If
            End If

            If cb3d Then
                Application.DoEvents()
                errlogString += errFiller & "Processing Preview Icon" & vbNewLine
                chkViewExists_Delete(tb3dView, True, Nothing, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing)
                setCreate3dView(tb3dView, doc)
                Application.DoEvents()
            End If


            ' Purge runs before material deletion. purgeAll returns the count of primary items.
            ' items and itemString are read back afterwards for the related count and a
            ' brace-delimited list, which is turned into dash-separated text for the log.
            If cbMatDel Then
                Application.DoEvents()
                errlogString += errFiller & "Processing Auto Purge" & vbNewLine
                Dim items As Integer = 0
                Dim itemString As String = ""
                errlogString += errFiller & "Purged " & autopurge.purgeAll(doc, True, items, itemString) & " primary items" & vbNewLine
                errlogString += errFiller & "Purged a total of " & items & " related items" & vbNewLine
                errlogString += itemString.Replace("{", " - ") & vbNewLine

                errlogString += errFiller & "Processing Material Deletion" & vbNewLine
                DeleteUnusedMaterials(doc)
                Application.DoEvents()
            End If

            ' Metric and imperial are separate flags. If both are set, both conversions run and
            ' imperial runs last.
            If cbMetric Then
                Application.DoEvents()
                errlogString += errFiller & "Processing Family Units to Metric" & vbNewLine
                Dim err_excp As String = exploreUnits(UnitSystem.Metric)
                If Not String.IsNullOrEmpty(err_excp) Then errlogString += errFiller & err_excp & vbNewLine
                Application.DoEvents()
            End If

            If cbimperial Then
                Application.DoEvents()
                errlogString += errFiller & "Processing Family Units to Imperial" & vbNewLine
                Dim err_excp As String = exploreUnits(UnitSystem.Imperial)
                If Not String.IsNullOrEmpty(err_excp) Then errlogString += errFiller & err_excp & vbNewLine
                Application.DoEvents()
            End If

            If cbRenMat Then
                Application.DoEvents()
                errlogString += errFiller & "Processing Material Updating" & vbNewLine
                updMat(doc)
                Application.DoEvents()
            End If

            'If process params - resolve names
            If cbResolveNames = CheckState.Indeterminate And cbRenPar Then
                errlogString += errFiller & "Resolving all parameters" & vbNewLine
                Dim nestedSharedParFound As Boolean = False
                resolveAllPars(doc, myParameterSort.None, CheckState.Unchecked, nestedSharedParFound)

                If nestedSharedParFound Then
                    'prevents the transaction commit err
                    transStop(True, False, False)
                    errlogString += errFiller & "Nested families identified for manual Reload and Name Resolve of parameters" & vbNewLine

                    ' Each nested family found is listed in the log and the host file goes into
                    ' manualEditFile. A new transaction is then started so later steps still have
                    ' one open.
                    Dim nestedFamsIn As SortedList(Of String, String) = getNestedFamiliesWithSharedParameters(doc, "")
                    writelog(doc.PathName & "," & doc.Title & ",Nested shared parameter usage. Requires manual processing. " & getFileNameOrPath(doc.PathName, False, True), manualEditFile, False, False, False, False, False, False)
                    For Each fam As KeyValuePair(Of String, String) In nestedFamsIn
                        errlogString += errFiller & "Manual Check and Name Resolve Nested Family: " & fam.Key & vbNewLine
                    Next
                    transStart("HotF", False)
                End If

                Application.DoEvents()
            End If

            If cbRenPar And cbRenParFileExists Then
                Application.DoEvents()
                errlogString += errFiller & "Processing Parameter Adding / Replacing" & vbNewLine

                ' Ascending plus list gives Both, ascending alone gives Ascending, list alone
                ' gives ByList, and neither leaves None.
                Dim rPsort As myParameterSort = myParameterSort.None
                If cbSortAscending Then
                    If cbSortByList Then
                        rPsort = myParameterSort.Both
                    Else
                        rPsort = myParameterSort.Ascending
                    End If
                Else
                    If cbSortByList And cbSortAscending = False Then
                        rPsort = myParameterSort.ByList
                    End If
                End If

                ' cbResolveNames is passed on with all three of its states.
                renameReplacePars(doc, rPsort, cbResolveNames)
                Application.DoEvents()
            End If

            If cbText Then
                Application.DoEvents()
                errlogString += errFiller & "Processing TextElement Properties" & vbNewLine
                ' When both text flags are set, text type import runs before name building.
                importTypes("TextElementType", doc)
                Application.DoEvents()
            End If

            If cbBuildTextname Then
                Application.DoEvents()
                errlogString += errFiller & "Processing TextElement Names" & vbNewLine
                buildTextname("TextElementType", doc)
                Application.DoEvents()
            End If

            If cbRepText Then
                Application.DoEvents()
                errlogString += errFiller & "Processing Text Replacement" & vbNewLine
                ' Row 0 of replaceText is skipped. In each later row, column 0 is the search text
                ' and column 1 the replacement; columns 5, 3, 4 and 2 are converted with CBool and
                ' passed in that argument order.
                For i As Integer = 1 To replaceText.GetUpperBound(0)
                    Dim itemsChanged As String = batchText.replacestringsinall(doc, replaceText(i, 0), replaceText(i, 1), CBool(replaceText(i, 5)), CBool(replaceText(i, 3)), CBool(replaceText(i, 4)), CBool(replaceText(i, 2)), "")
                    ' The returned change list uses braces as separators, which become commas and
                    ' line breaks in the log.
                    errlogString += itemsChanged.Replace("{", ",").Replace("}", vbNewLine)
                Next
                Application.DoEvents()
            End If

            If cbrenNest Then
                Application.DoEvents()
                errlogString += errFiller & "Processing Renaming Nested Families" & vbNewLine
                Dim c As Boolean = renameNested(doc)

                Application.DoEvents()
            End If

            ' processNested runs with no transaction open and walks the whole nested tree. The
            ' host's category name is passed down to every level.
            If cbUpdCats Then
                Application.DoEvents()
                transStop(True, False, False)

                processNested(doc, doc.OwnerFamily.FamilyCategory.Name)

                transStart("ZentaDex", False)
                Application.DoEvents()
            End If

            ' Skipped when cbUpdCats is set, because processNested already saves each nested
            ' family when cbSaveNested is on; running both would write each family twice.
            If cbSaveNested And Not cbUpdCats Then
                Application.DoEvents()
                transStop(True, False, False)

                saveNested(doc, doc.OwnerFamily.FamilyCategory.Name)

                transStart("ZentaDex", False)
                Application.DoEvents()
            End If
        End If


        ' Reporting sits outside the cbDis block, so it runs even when processing is disabled. The
        ' detailed pass runs only inside the basic one.
        If cbDet1 And Not noReport Then
            Application.DoEvents()
            transStop(True, False, False)
            errlogString += errFiller & "Reporting Family Information" & vbNewLine
            listAllFamilyInfo(doc, False)

            If cbDet2 Then
                Application.DoEvents()
                errlogString += errFiller & "Reporting Detailed Family Information" & vbNewLine
                listAllFamilyInfo(doc, cbDet2)

                chkDims(doc, cbDet4)

                ' The shared parameters returned as text are appended to harvestedParsFile only
                ' when they are not blank.
                Dim fhprops As String = getsharedparsastext(doc, False, "1", "Default", False)
                If Not String.IsNullOrWhiteSpace(fhprops) Then
                    writelog(fhprops, harvestedParsFile, False, False, True, True, False, False)
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Renames an entry in the header line of the family's type catalogue, the .txt file beside the
    ''' family with the same base name (Door.rfa gives Door.txt). A name X is matched as ",X##", so
    ''' Width must appear as ",Width##". Returns False when the document is Nothing, there is no
    ''' catalogue or the header lacks the name; otherwise it returns the write result.
    ''' </summary>
    Private Function updCatalogFile(localdoc As Document, fromName As String, toName As String) As Boolean

        If localdoc Is Nothing Then Return False

        'If there is a type catalogue then update it to the new name
        Dim fcpath As String = localdoc.PathName,
            fullCatPath As String = fcpath.Substring(0, fcpath.LastIndexOf(".")) & ".txt"

        If File.Exists(fullCatPath) Then
            Dim a_outfil As String() = textFileReadLines(fullCatPath, False)

            fromName = "," & fromName & "##"
            toName = "," & toName & "##"

            If Not a_outfil(0).Contains(fromName) Then Return False

            a_outfil(0) = a_outfil(0).Replace(fromName, toName)

            Return textFileWrite(fullCatPath, a_outfil, False, False, False, True)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Depth-first over nested families: each editable family is opened, processed by a recursive
    ''' call, loaded back into its host and optionally saved. This updates the innermost families
    ''' before the hosts that contain them. Categories are then updated on localDoc in its own
    ''' transaction, and localDoc is returned for the caller to reload. refDoc carries the top-level
    ''' category name to every level.
    ''' </summary>
    Private Function processNested(ByVal localDoc As Document, refDoc As String) As Document

        Dim ct As Integer = 0
        deleteUnusedFamilies(localDoc)

        ' nestedFamilyCount counts only families whose category allows bound parameters, while the
        ' loop visits every editable family. A document whose families all fail that test skips
        ' the loop but still gets its category update.
        If nestedFamilyCount(localDoc) > 0 Then
            hasRecursiveFamily(localDoc, True)

            Dim familyFilter As New ElementClassFilter(GetType(Family))
            Dim collector As ICollection(Of Element) = New FilteredElementCollector(localDoc) _
                .WherePasses(familyFilter).ToElements()

            'keep copy of the project doc
            Dim projDoc As Document = localDoc

            errlogString += errFiller & "Processing nested families commenced" & vbNewLine

            'prepare directory to store processed nested families
            Dim fam_path As String = familyDir & "Nested Families"

            If Not Directory.Exists(fam_path) Then
                Directory.CreateDirectory(fam_path)
            End If

            For Each nextFamily As Family In collector

                If nextFamily.IsEditable Then
                    ' The host transaction is closed before EditFamily, because the Revit API does
                    ' not allow EditFamily while a transaction is open.
                    If localDoc.IsModifiable Then transStop(True, False, False)
                    ' Open nested family here
                    Command.skipViewRename = True
                    Dim nDoc As Document = projDoc.EditFamily(nextFamily)

                    'to fix double unit processing
                    If nextFamily.Name <> "" Then
                        If Not cbDis Then deleteUnusedFamilies(nDoc)

                        Dim errst As String = errFiller

                        errlogString += errFiller & "Nested Family: " & nDoc.Title & vbNewLine
                        ' Doubling errFiller indents the nested log one level deeper: a two-space
                        ' filler becomes four, then eight at the next level. errst restores it
                        ' once the child is done.
                        errFiller += errFiller

                        ' The recursive call returns the document it receives, so nDoc still
                        ' refers to the opened nested family.
                        nDoc = processNested(nDoc, refDoc)

                        errlogString += errFiller & "Reloading nested family: " & nDoc.Title & " into: " & localDoc.Title & vbNewLine
                        Dim fllo As New ArFamilyLoadOptionsNoOverwrite

                        Try
                            ' Any host transaction is ended before the nested family is loaded
                            ' back into the host.
                            If localDoc.IsModifiable Then transStop(False, False, False)
                            nDoc.LoadFamily(localDoc, fllo)

                            If cbSaveNested Then
                                Try
                                    Dim saso As New SaveAsOptions
                                    saso.OverwriteExistingFile = True
                                    nDoc.SaveAs(fam_path & "\" & nDoc.Title, saso)

                                    errlogString += "Nested family saved to: " & fam_path & "\" & nDoc.Title & vbNewLine
                                Catch ex As Exception
                                    errlogString += "Failed nested family save with: " & nDoc.Title & vbNewLine & ex.Message & vbNewLine & ex.StackTrace & vbNewLine
                                End Try
                            End If

                            ' ct counts only families whose load into the host succeeded; a failed
                            ' save inside does not change it.
                            ct += 1
                        Catch ex As Exception
                            errlogString += "Failed nested load with: " & nDoc.Title & vbNewLine & ex.Message & vbNewLine & ex.StackTrace & vbNewLine
                        End Try
                        errFiller = errst
                    End If

                    'close the nested family doc without saving changes
                    If nDoc IsNot Nothing Then
                        ' Closed without saving, because the changes already reached the host
                        ' through LoadFamily and, when requested, the SaveAs copy.
                        nDoc.Close(False)
                    End If
                    Command.skipViewRename = Command.viewRenameEnabled
                End If
            Next

            If ct > 0 Then
                errlogString += errFiller & errFiller & "Nested Families: Processed " & ct & vbNewLine
            Else
                errlogString += errFiller & errFiller & "Nested Families: None found" & vbNewLine
            End If

            errlogString += errFiller & "Processing nested families completed" & vbNewLine

        End If


        ' Start and Commit failures are swallowed, so updCats runs whether or not this transaction
        ' actually started.
        Dim t As Transaction = New Transaction(localDoc, localDoc.Title)

        Try
            t.Start()
        Catch ex As Exception
        End Try

        If cbUpdCats Then
            errlogString += errFiller & "Processing Categories" & vbNewLine
            updCats(localDoc, refDoc)
        End If

        Try
            t.Commit()
        Catch ex As Exception
        End Try

        Return localDoc
    End Function

    ''' <summary>
    ''' Counterpart of processNested that writes each nested family to nestDir instead of reloading
    ''' it. It recurses first, so the deepest families are saved before their hosts. ct is
    ''' incremented even when SaveAs fails, so the logged count is of families visited, not files
    ''' written.
    ''' </summary>
    Private Function saveNested(ByVal localDoc As Document, refDoc As String) As Document

        Dim ct As Integer = 0

        deleteUnusedFamilies(localDoc)

        If nestedFamilyCount(localDoc) > 0 Then
            hasRecursiveFamily(localDoc, True)

            Dim familyFilter As New ElementClassFilter(GetType(Family))
            Dim collector As ICollection(Of Element) = New FilteredElementCollector(localDoc) _
                .WherePasses(familyFilter).ToElements()

            'keep copy of the project doc
            Dim projDoc As Document = localDoc

            errlogString += errFiller & "Saving nested families commenced" & vbNewLine
            For Each nextFamily As Family In collector

                If nextFamily.IsEditable Then
                    ' The open transaction is closed before EditFamily, for the same reason as in
                    ' processNested.
                    If projDoc.IsModifiable Then transStop(True, False, False)

                    ' Open nested family here
                    Dim nDoc As Document = projDoc.EditFamily(nextFamily)

                    'to fix double unit processing
                    If nextFamily.Name <> "" Then

                        Dim errst As String = errFiller

                        errlogString += errFiller & "Nested Family: " & nDoc.Title & vbNewLine
                        errFiller += errFiller

                        nDoc = saveNested(nDoc, refDoc)

                        Dim fllo As New ArFamilyLoadOptionsNoOverwrite
                        Try
                            Dim saso As New SaveAsOptions
                            saso.OverwriteExistingFile = True
                            nDoc.SaveAs(nestDir & "\" & nDoc.Title, saso)

                            errlogString += errFiller & errFiller & "Save nested family to: " & nestDir & "\" & nDoc.Title & vbNewLine
                        Catch ex As Exception
                            errlogString += "Failed nested family save with: " & nDoc.Title & vbNewLine & ex.Message & vbNewLine & ex.StackTrace & vbNewLine
                        End Try

                        ct += 1
                        errFiller = errst
                    End If

                    'close the nested family doc without saving changes
                    If nDoc IsNot Nothing Then
                        nDoc.Close(False)
                    End If
                End If

            Next

            If ct > 0 Then
                errlogString += errFiller & errFiller & "Nested Families: Saved " & ct & vbNewLine
            Else
                errlogString += errFiller & errFiller & "Nested Families: None found" & vbNewLine
            End If

            errlogString += errFiller & "Processing nested families save completed" & vbNewLine

        End If

        Return localDoc
    End Function

    ''' <summary>
    ''' Counts the family elements in localDoc that are editable, have a non-empty name and belong
    ''' to a category that accepts bound parameters. processNested and saveNested use the count only
    ''' to decide whether to enter their loops.
    ''' </summary>
    Public Shared Function nestedFamilyCount(localDoc As Document) As Integer
        Dim familyFilter As New ElementClassFilter(GetType(Family))
        Dim collector As ICollection(Of Element) = New FilteredElementCollector(localDoc) _
            .WherePasses(familyFilter).ToElements()

        Dim ct As Integer = 0
        For Each nextFamily As Family In collector
            If nextFamily.IsEditable Then

                Dim famName As String = nextFamily.FamilyCategory.Name

                If nextFamily.Name <> "" And nextFamily.FamilyCategory.AllowsBoundParameters Then
                    ct += 1
                End If
            End If
        Next

        Return ct
    End Function

    ''' <summary>
    ''' Checks MYactiveDoc.doc, not a passed document, for ImportInstance elements. When any exist,
    ''' it logs a notice, appends the document path to importsfiles.txt under cntrlDirectory and
    ''' returns True.
    ''' </summary>
    Public Shared Function importsCount() As Boolean

        Dim impFilt As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc) _
            .OfClass(GetType(ImportInstance)).ToElements

        If impFilt.Count > 0 Then
            errlogString += errFiller & "Imports Detected"
            writelog(MYactiveDoc.doc.PathName, cntrlDirectory & "importsfiles.txt", False, False, False, False, False, False)
            Return True
        End If

        Return False

    End Function

End Class
