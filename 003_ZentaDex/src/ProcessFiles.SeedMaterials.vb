' Brings project materials in line with reference data and gathers family information for a Revit
' batch process. updMat opens one transaction, applies spreadsheet material values, then, when
' matDoc is set, calls copySeedMats. copySeedMats overwrites each project material that differs
' from a same-named material in an open seed document, copying colours, fill patterns, surface
' settings and assets, and returns a text log. The other helpers back up a family's catalog text
' file, re-resolve shared family parameters, and walk nested editable families recursively to list
' those holding shared parameters. updMat and resolveAllPars both append their messages to
' errlogString.
#Region "Imports"
Imports System.IO
Imports System.Windows.Forms

Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

Imports ZentaDex.ExtensionsModule
Imports ZentaDex.Utils

Imports UI = Autodesk.Revit.UI
#End Region

Partial Public Class ProcessFiles
    Implements IExternalCommand

    ''' <summary>
    ''' When set, updMat runs the seed copy and goes ahead even if the fixmats spreadsheet is
    ''' absent; copySeedMats itself finds the seed by path and does not read this field.
    ''' </summary>
    Public Shared matDoc As Document

#Region "Process"
    Public Function copySeedMats() As String
        ' The result stays Nothing when no seed document is open, because the jump to cleanup
        ' skips all work.
        copySeedMats = Nothing
        Dim allDocs As DocumentSet = MYactiveApp.app.Documents
        Dim seedMatDoc As Document = Nothing
        For Each doc As Document In allDocs
            ' The path match ignores case, and the first open document whose path contains
            ' materialseed is used.
            If doc.PathName.ToLower.Contains("materialseed") Then
                seedMatDoc = doc
                GoTo dispMats
            End If
        Next
        GoTo cleanup
dispMats:
        Dim projMats As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).OfCategory(BuiltInCategory.OST_Materials).ToElements()
        Dim sdMats As List(Of Element) = New FilteredElementCollector(seedMatDoc).OfCategory(BuiltInCategory.OST_Materials).ToElements()
        Dim errstring As String = ""
        Dim pr As Boolean = True
        Dim infoLog As String = ""
        For Each elem As Material In projMats
            Dim sdMat As Material = Nothing
            For Each seedmat As Material In sdMats
                ' Names must match exactly, including case; a project material with no seed
                ' counterpart is left as it is.
                If seedmat.Name.Equals(elem.Name) Then
                    sdMat = seedmat
                    Exit For
                End If
            Next
            If sdMat Is Nothing Then Continue For
            ' Only materials that compareMaterials reports as different are rewritten. errstring
            ' is cleared so comparison text stays out of the log, and it then collects messages
            ' from the three asset resolvers.
            If Not Utils.compareMaterials(sdMat, elem, errstring) Then
                errstring = ""
                infoLog = infoLog & "Updating from Seed File," & elem.Name & vbCrLf
                ' The copyPars text is reshaped for the log: "{Mark}{Cost}" becomes ", Mark",
                ' newline and tab, ", Cost", newline and tab, and TrimEnd drops the trailing
                ' whitespace.
                infoLog = infoLog & vbTab & Utils.copyPars(sdMat, elem, "", "", Nothing, Nothing, False, False, True).Replace("{", ", ").Replace("}", vbCrLf & vbTab).TrimEnd & vbCrLf
                With elem
                    .CutForegroundPatternColor = sdMat.CutForegroundPatternColor
                    .CutBackgroundPatternColor = sdMat.CutBackgroundPatternColor
                    .SurfaceForegroundPatternColor = sdMat.SurfaceForegroundPatternColor
                    .SurfaceBackgroundPatternColor = sdMat.SurfaceBackgroundPatternColor
                    'update fill pattern ids, creating the pattern in the document if it doesn't exist there
                    Dim fpName As String = Utils.getFillPatternNameByID(sdMat.CutForegroundPatternId, sdMat.Document)
                    ' Patterns are carried over by name because element ids belong to one
                    ' document. An empty name clears the slot; otherwise the project's pattern
                    ' with that name is reused, or a new one is created from the seed's pattern
                    ' definition. The three blocks below follow the same rule.
                    If String.IsNullOrEmpty(fpName) Then
                        .CutForegroundPatternId = ElementId.InvalidElementId
                    Else
                        Dim fillPattEl As FillPatternElement = getFillPatternElementByName(fpName, elem.Document)
                        If fillPattEl IsNot Nothing Then
                            .CutForegroundPatternId = fillPattEl.Id
                        Else
                            .CutForegroundPatternId = FillPatternElement.Create(elem.Document, getFillPatternElementByName(fpName, sdMat.Document).GetFillPattern).Id
                        End If
                    End If
                    fpName = Utils.getFillPatternNameByID(sdMat.CutBackgroundPatternId, sdMat.Document)
                    If String.IsNullOrEmpty(fpName) Then
                        .CutBackgroundPatternId = ElementId.InvalidElementId
                    Else
                        Dim fillPattEl As FillPatternElement = getFillPatternElementByName(fpName, elem.Document)
                        If fillPattEl IsNot Nothing Then
                            .CutBackgroundPatternId = fillPattEl.Id
                        Else
                            .CutBackgroundPatternId = FillPatternElement.Create(elem.Document, getFillPatternElementByName(fpName, sdMat.Document).GetFillPattern).Id
                        End If
                    End If
                    fpName = Utils.getFillPatternNameByID(sdMat.SurfaceForegroundPatternId, sdMat.Document)
                    If String.IsNullOrEmpty(fpName) Then
                        .SurfaceForegroundPatternId = ElementId.InvalidElementId
                    Else
                        Dim fillPattEl As FillPatternElement = getFillPatternElementByName(fpName, elem.Document)
                        If fillPattEl IsNot Nothing Then
                            .SurfaceForegroundPatternId = fillPattEl.Id
                        Else
                            .SurfaceForegroundPatternId = FillPatternElement.Create(elem.Document, getFillPatternElementByName(fpName, sdMat.Document).GetFillPattern).Id
                        End If
                    End If
                    fpName = Utils.getFillPatternNameByID(sdMat.SurfaceBackgroundPatternId, sdMat.Document)
                    If String.IsNullOrEmpty(fpName) Then
                        .SurfaceBackgroundPatternId = ElementId.InvalidElementId
                    Else
                        Dim fillPattEl As FillPatternElement = getFillPatternElementByName(fpName, elem.Document)
                        If fillPattEl IsNot Nothing Then
                            .SurfaceBackgroundPatternId = fillPattEl.Id
                        Else
                            .SurfaceBackgroundPatternId = FillPatternElement.Create(elem.Document, getFillPatternElementByName(fpName, sdMat.Document).GetFillPattern).Id
                        End If
                    End If
                    .Shininess = sdMat.Shininess
                    .Smoothness = sdMat.Smoothness
                    .Transparency = sdMat.Transparency
                    .UseRenderAppearanceForShading = sdMat.UseRenderAppearanceForShading
                End With
                ' The render, structural and thermal assets are resolved after the direct
                ' properties, and each resolver can add text to errstring.
                materialUtils.resolveRenderAppearance(sdMat, elem, elem, errstring, pr)
                materialUtils.resolveStructuralAsset(sdMat, elem, elem, errstring, pr)
                materialUtils.resolveThermalAsset(sdMat, elem, elem, errstring, pr)
                infoLog = infoLog & errstring
            End If
        Next
        ' The log holds one block per updated material and is empty when nothing differed.
        Return infoLog
cleanup:
    End Function

    Public Function updMat(localDoc As Document) As Boolean
        ' The method gives up only when there is neither a fixmats spreadsheet in the control
        ' directory nor a seed document.
        If Not File.Exists(cntrlDirectory & excelFileName("fixmats")) AndAlso matDoc Is Nothing Then
            Return False
        End If
        ' The spreadsheet import and seed copying both run between transStart and transStop.
        Utils.transStart("Material", False)
        ' rowsupd is passed to setMatVals to receive its row count.
        Dim rowsupd As Integer = 0
        getAllMats(localDoc)
        errlogString += MatImportExport.setMatVals(matVals, True, True, rowsupd, localDoc, errFiller, True, True)
        If matDoc IsNot Nothing Then
            ' If no seed document is open, copySeedMats returns Nothing, and VB string
            ' concatenation treats that as empty.
            errlogString += copySeedMats()
        End If
        ' The spreadsheet import and the seed copy are committed or discarded together by this
        ' single transStop.
        Utils.transStop(False, False, False)
        Return True
    End Function

    Private Function stringToBoolean(ByVal str As String) As Boolean
        ' In VB, comparing Nothing with "" with = is already True, so a Nothing argument returns
        ' False here.
        If str = "" Or str Is Nothing Then
            Return False
        End If
        str = str.ToLower
        ' Matching ignores case: "YES" becomes "yes" and gives True, while "no", "0" or "2" give
        ' False.
        Select Case str
            Case "1", "y", "yes", "true"
                Return True
            Case Else
                Return False
        End Select
    End Function
#End Region

#Region "Utils"
    Private Function backupCatalogFile(doc As Document) As Boolean
        ' For a document at C:\fam\Door.rfa, the catalog is C:\fam\Door.txt. The path needs an
        ' extension, otherwise Substring receives a negative length.
        Dim filepath As String = doc.PathName.Substring(0, doc.PathName.LastIndexOf(".")) & ".txt"
        ' Nothing converts to False, so a missing catalog looks the same to the caller as a failed
        ' copy.
        If Not File.Exists(filepath) Then Return Nothing
        Try
            ' The earlier .bak file is overwritten, so only the latest copy is kept.
            File.Copy(filepath, filepath & ".bak", True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function resolveAllPars(doc As Document, Optional sortPars As myParameterSort = myParameterSort.None,
                                    Optional resolveNames As Windows.Forms.CheckState = Windows.Forms.CheckState.Unchecked,
                                    Optional ByRef failedResolve As Boolean = Nothing) As Boolean
        ' The shared parameter file is set first because changeParameterGroup resolves each name
        ' against it.
        setSharedParameterFile(m_sharedFilePath)
        Dim unsetNames As Boolean = False
        For Each fparam As FamilyParameter In doc.FamilyManager.Parameters
            If fparam.IsShared Then
                ' failedResolve is filled by the call; a single failure is enough to make the
                ' method return False.
                renameSharedPar.changeParameterGroup(doc, tbSharedParFile, fparam.Definition.Name, Nothing, failedResolve, Nothing, errlogString)
                If failedResolve Then
                    unsetNames = True 'logg all errors
                End If
            End If
        Next
        If unsetNames Then
            ' The message is written once after the loop, however many parameters failed.
            errlogString += errFiller & "FAILED: Name Resolve: " & fdoc_shared.Title & vbCrLf & "Open family from Manual Edit, Reload All families, Try Resolve again using 'Process Current'." & vbCrLf
        End If
        Return Not unsetNames
    End Function

    Public Shared Function getNestedFamiliesWithSharedParameters(localdoc As Document, prefix As String) As SortedList(Of String, String)

        Dim collector As FilteredElementCollector = New FilteredElementCollector(localdoc)
        Dim classFilter As ElementClassFilter = New ElementClassFilter(GetType(Family))
        Dim templist As List(Of Element) = New List(Of Element)
        templist = collector.WherePasses(classFilter).ToElements

        Dim dict As SortedList(Of String, String) = New SortedList(Of String, String)
        'get shared parameters in project
        Dim projSharedParams As List(Of SharedParameterElement) = getallSharedparameterelements("", localdoc)
        ' A document without shared parameter elements gives Nothing, not an empty list, so
        ' callers must test for Nothing.
        If projSharedParams Is Nothing OrElse projSharedParams.Count = 0 Then
            Return Nothing
        End If

        ' With an empty prefix and a project titled A.rvt, the first key is "A.rvt", mapped to the
        ' project path.
        Dim fName As String = prefix & localdoc.Title
        If Not dict.ContainsKey(fName) Then dict.Add(fName, localdoc.PathName)

        For Each fam As Family In templist
            If Not fam.IsEditable Then Continue For
            ' Families that cannot be edited or have no types are skipped without opening them.
            If getFamilySymbols(fam).Count = 0 Then Continue For
            Dim doc As Document = Nothing
            ' A family named like the document itself refers to localdoc, which is not opened,
            ' searched again or closed.
            If fam.Name.ToLower = trimEnd(localdoc.Title.ToLower, ".rfa") Then Continue For
            ' EditFamily opens the family as a separate document, which is closed at the end of
            ' this iteration.
            doc = localdoc.EditFamily(fam)
            If doc Is Nothing Then Continue For
            If doc.myHasSharedParameterElements Then
                'add to list
                Dim nestedFName As String = fName & "|" & doc.Title
                dict.Add(nestedFName, doc.PathName)
                ' The recursive call repeats the key "A.rvt|B.rfa", which ContainsKey skips, and
                ' adds deeper keys such as "A.rvt|B.rfa|C.rfa".
                Dim tempdict As SortedList(Of String, String) = getNestedFamiliesWithSharedParameters(doc, fName & "|")
                For Each item As KeyValuePair(Of String, String) In tempdict
                    If Not dict.ContainsKey(item.Key) Then
                        dict.Add(item.Key, item.Value)
                    End If
                Next
            End If
            Try
                ' The family document is closed without saving, and any error from closing is
                ' ignored so the loop goes on.
                doc.Close(False)
            Catch ex As Exception
            End Try
        Next
        Return dict
    End Function

#End Region

End Class
