' Copies a Revit model and its linked models into a target folder and repoints the links at the
' copies (linkcopynew), or compacts a model and its links in place (linkcompact). linkcopynew
' copies each top-level link file, opens the copy, recurses into it and reloads the host's link
' from the copy. It then runs processDeletion, optionally purges, saves the host into savepath and
' closes it. linkcompact cleans, compacts and closes a model, then opens each top-level link it
' recorded and recurses. Both rely on the shared copiedFiles and processedFiles collections to
' stop a path being copied or processed twice across recursive calls, and both return
' brace-delimited log text.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Linq

Partial Public Class outofhours
    Implements IExternalCommand

    ''' <summary>
    ''' doc is ByRef because it can be closed and replaced by a reopened document, and it is set to
    ''' Nothing once closed. nestedCall stops appendVersion being added to the host's own name: a
    ''' recursive call gets the copy's PathName, whose file name already had appendVersion added
    ''' when the copy was named, so appending again would double it.
    ''' </summary>
    Public Shared Function linkcopynew(ByRef doc As Document, ByVal savepath As String, ByVal fullpathname As String, ByVal relativePath As String, Optional ByVal appendVersion As String = "",
    Optional ByVal nestedCall As Boolean = False, Optional ByVal deleteviewsStr As String = Nothing, Optional ByVal deletefamily As List(Of String) = Nothing, Optional ByVal excludeViews As String = Nothing, Optional ByVal parlist As List(Of myParameterUpdaterClass) = Nothing,
    Optional ByVal backup As Boolean = True, Optional ByVal ignoreLinks As Boolean = False, Optional ByVal openWorksetConfOption As WorksetConfigurationOption = WorksetConfigurationOption.OpenLastViewed, Optional ByVal purgeFile As Boolean = False) As String

        Dim logger As String = ""
' Jump target after the host is reopened with worksets open; logger is declared above it, so
' entries written before the restart are kept.
torestart:
        Dim closeFile As Boolean = True
        ' Documents loaded as links are refused outright, with nothing copied or saved.
        If doc.IsLinked Then
            Return "Information{Unable to process linked files in current project}"
        End If
        Dim projectname As String = Utils.getFileNameOrPath(fullpathname, True)

        Dim filename As String = Utils.getFileNameOrPath(fullpathname, False, True)
        ' appendVersion is applied only on the top-level call.
        If Not nestedCall Then
            filename &= appendVersion
        End If
        Dim ext As String = ".rvt"
        If doc IsNot Nothing AndAlso doc.IsFamilyDocument Then
            ext = ".rfa"
        End If
        Dim fec = New FilteredElementCollector(doc)
        Dim ecf = New ElementCategoryFilter(BuiltInCategory.OST_RvtLinks)
        ' Collects link types rather than instances, so each linked file is visited once however
        ' many times it is placed.
        Dim elementTypeCollector = fec.WherePasses(ecf).WhereElementIsElementType()
        Dim revitLinks = elementTypeCollector.ToElements()
        Dim linkFilenames As New List(Of String)
        Dim nestedLinks As New List(Of String)
        Dim newsavepath As String = savepath
        If ignoreLinks = False Then

            ' First pass: if any link type sits in a closed workset, the host is closed without
            ' saving, reopened with worksets and the whole method restarts. Unsaved changes to doc
            ' are lost at that point.
            For Each linkElem As Element In revitLinks
                Dim ecRevitLink As RevitLinkType = TryCast(linkElem, RevitLinkType)
                If Utils.isWorksetOpen(ecRevitLink.WorksetId, ecRevitLink.Document) = False Then
                    logger &= "Information{Link in Closed Workset. Opening all worksets for{" & fullpathname & "}"
                    doc.Close(False)
                    doc = sharedFileOpen.openDocWithWorksets(fullpathname, "", "")
                    GoTo torestart
                End If
            Next

            For Each elem As Element In revitLinks
                Dim curLinkType As RevitLinkType = CType(elem, RevitLinkType)
                ' Nested links are not copied here; only the parent's path is noted, since the
                ' nested file is reached when the parent's copy is opened and scanned recursively.
                If curLinkType.IsNestedLink = True Then
                    Dim parentpath As String = ""
                    Dim parentLink As RevitLinkType = doc.GetElement(curLinkType.GetParentId())
                    Dim parentfilepath As String = Utils.getRevitPath(parentLink, parentpath)
                    If nestedLinks.Contains(parentfilepath) = False Then
                        nestedLinks.Add(parentfilepath)
                    End If
                Else
                    Dim path As String = ""
                    Dim curfilepath As String = Utils.stripQuote(Utils.getRevitPath(elem, path))
                    ' Every copied link gets ".rvt" after its name plus appendVersion, whatever
                    ' its source extension.
                    Dim curfilename As String = Utils.getFileNameOrPath(curfilepath, False, True) & appendVersion & ".rvt"
                    newsavepath = savepath
                    ' This branch covers a link that already points at its target path and whose
                    ' target file exists. The copy source is then the folder of relativePath, and
                    ' no reload follows because the link already resolves there.
                    If curfilepath.Equals(newsavepath & curfilename) = True And System.IO.File.Exists(newsavepath & curfilename) Then
                        If (copiedFiles.Contains(newsavepath & curfilename) = False) And (processedFiles.Contains(newsavepath & curfilename) = False) Then
                            ' The enclosing test already confirmed the target exists, so in this
                            ' branch the copy only runs when overWrite is True.
                            If System.IO.File.Exists(newsavepath & curfilename) And overWrite = False Then
                                logger &= "Information{Nested File Exists. Not Overwritten{" & Utils.getFileNameOrPath(relativePath, True) & curfilename & "{" & newsavepath & curfilename & "}"
                            Else
                                Try
                                    System.IO.File.Copy(Utils.addSlashtoFolder(Utils.getFileNameOrPath(relativePath, True)) & curfilename, newsavepath & curfilename, True)
                                Catch ex As Exception
                                    logger &= "FAILURE{Nested File Copy failed{" & Utils.getFileNameOrPath(relativePath, True) & curfilename & "{" & newsavepath & curfilename & "}"
                                    ' A failed copy skips the recursive open for this link, but
                                    ' the loop carries on with the next one.
                                    Continue For
                                End Try
                                copiedFiles.Add(newsavepath & curfilename)
                                logger &= "Information{Nested File Copied{" & Utils.getFileNameOrPath(relativePath, True) & curfilename & "{" & newsavepath & curfilename & "}"
                                'nested link copied, now open the nested link to recursively search for links
                                Dim linkFilePath As String = (newsavepath & curfilename)
                                If processedFiles.Contains(linkFilePath) = False Then

                                    logger &= "Information{Nested Link Opened{" & linkFilePath & "}"

                                    ' The copy is opened detached from central when backup is
                                    ' False, and always with the last-viewed workset
                                    ' configuration.
                                    Dim curDoc As Document = sharedFileOpen.openDocWithWorksets(linkFilePath, "", "", detachFromCentral:=(Not backup), openWorksetsConfigOptions:=WorksetConfigurationOption.OpenLastViewed)

                                    Try
                                        ' The recursive call saves and closes curDoc itself. The
                                        ' Catch only closes it when an exception escapes, then
                                        ' rethrows to the caller.
                                        logger &= linkcopynew(curDoc, savepath, curDoc.PathName, relativePath, appendVersion, True, deleteviewsStr, deletefamily, excludeViews, parlist, backup, openWorksetConfOption:=openWorksetConfOption, purgeFile:=purgeFile)
                                    Catch
                                        If curDoc IsNot Nothing Then curDoc.Close(False)
                                        Throw
                                    End Try
                                    ' Recorded after the recursion, so a failing nested call
                                    ' leaves the path unmarked.
                                    processedFiles.Add(linkFilePath)
                                End If
                            End If
                        End If
                    Else
                        'do the copy first then handle the relink and open of the other linked files
                        If copiedFiles.Contains(newsavepath & curfilename) = False And processedFiles.Contains(newsavepath & curfilename) = False Then
                            ' If the target exists and overWrite is False, the copy and recursion
                            ' are skipped, but the reload below still points the link at the
                            ' existing target file.
                            If System.IO.File.Exists(newsavepath & curfilename) And overWrite = False Then
                                logger &= "Information{Nested File Exists. Not Overwritten{" & newsavepath & curfilename & "}"
                            Else
                                Try
                                    System.IO.File.Copy(curfilepath, newsavepath & curfilename, True)
                                Catch ex As Exception
                                    logger &= "FAILURE{Nested File Copy failed{" & curfilepath & "{" & newsavepath & curfilename & "}"
                                    Continue For
                                End Try
                                copiedFiles.Add(newsavepath & curfilename)
                                logger &= "Information{Nested File Copied{" & curfilepath & "{" & newsavepath & curfilename & "}"
                                'nested link copied, now open the nested link to recursively search for links
                                Dim linkFilePath As String = (newsavepath & curfilename)
                                If processedFiles.Contains(linkFilePath) = False Then
                                    logger &= "Information{Nested Link Opened{" & linkFilePath & "}"

                                    ' Unlike the branch above, the caller's openWorksetConfOption
                                    ' is used here.
                                    Dim curDoc As Document = sharedFileOpen.openDocWithWorksets(linkFilePath, "", "", detachFromCentral:=(Not backup), openWorksetsConfigOptions:=openWorksetConfOption)

                                    Try
                                        ' ignoreLinks is passed through, so a nested copy follows
                                        ' the caller's setting for its own links.
                                        logger &= linkcopynew(curDoc, savepath, curDoc.PathName, relativePath, appendVersion, True, deleteviewsStr, deletefamily, excludeViews, parlist, backup, ignoreLinks, openWorksetConfOption:=openWorksetConfOption, purgeFile:=purgeFile)
                                    Catch
                                        If curDoc IsNot Nothing Then curDoc.Close(False)
                                        Throw
                                    End Try
                                    processedFiles.Add(linkFilePath)
                                End If


                            End If
                        End If

                        'relink
                        Dim cLink As RevitLinkType = TryCast(elem, RevitLinkType)
                        Try
                            ' The link is reloaded from the copy with no workset configuration. A
                            ' failure is only logged, which leaves the link pointing at its
                            ' previous source.
                            cLink.LoadFrom(ModelPathUtils.ConvertUserVisiblePathToModelPath(newsavepath & curfilename), Nothing)
                            logger &= "Information{Link Reloaded From{" & newsavepath & curfilename & "}"
                        Catch ex As Exception
                            logger &= "FAILED Link Reload{" & ex.Message & "{" & newsavepath & curfilename & "}"
                        End Try
                    End If
                End If
            Next

        End If


        ' OverwriteExistingFile lets SaveAs replace an earlier copy. A workshared host is saved as
        ' a new central.
        Dim mySaveAsOptions As New SaveAsOptions
        mySaveAsOptions.OverwriteExistingFile = True
        Dim myWorksharingSaveAsOptions As New WorksharingSaveAsOptions
        If doc.IsWorkshared Then
            myWorksharingSaveAsOptions.SaveAsCentral = True
            mySaveAsOptions.SetWorksharingOptions(myWorksharingSaveAsOptions)

        End If

        newsavepath = savepath


        ' The host is saved unless its target path, with or without the extension, is already in
        ' processedFiles. overWrite forces the save regardless.
        If (overWrite Or (processedFiles.Contains(newsavepath & filename) = False And processedFiles.Contains(newsavepath & filename & ext) = False)) Then

            ' The final False is passed to processDeletion; purging for this method is handled
            ' separately below by purgeFile.
            logger &= processDeletion(doc, deleteviewsStr, deletefamily, excludeViews, parlist, False)

            'save the new file
            'make sur the extension is there
            If filename.ToLower.Contains(".rvt") = False And filename.ToLower.Contains(".rfa") = False Then
                filename &= ext
            End If
            If purgeFile Then
                If purgeFile Then
                    ' purgeAll returns the count that is written to the log.
                    Dim purgecount As Integer = autopurge.purgeAll(doc, True)
                    logger &= "Information{Purged Elements{" & purgecount & "}"
                End If
            End If
            ' Saved to savepath joined directly with filename, so savepath needs to end with a
            ' separator.
            doc.SaveAs(savepath & filename, mySaveAsOptions)
            If doc.IsWorkshared Then

                'relinquish right away
                Dim myRelinquishOptions As New RelinquishOptions(True)
                myRelinquishOptions.UserWorksets = True
                WorksharingUtils.RelinquishOwnership(doc, myRelinquishOptions, New TransactWithCentralOptions)
                doc.Save(New SaveOptions)

            End If
            ' A sync runs only when the saved path differs from the path Utils.getRevitProjectPath
            ' reports for doc.
            If doc.PathName.Equals(Utils.getRevitProjectPath(doc)) = False Then
                logger &= SyncWithCentral(doc, True, True, True, "ZentaDex - Sync with Central")
            End If
            logger &= "Information{File Saved{" & newsavepath & filename & "}"
            ' Marking the saved path stops a later link that points at the same copy from saving
            ' it again.
            processedFiles.Add(newsavepath & filename)

        Else
            logger &= "Information{File Not Overwritten{" & newsavepath & filename & "}"
        End If
        ' closeFile is never cleared before this point, so the document is always closed here
        ' without saving. A close failure is logged rather than thrown.
        If closeFile Then
            Try
                doc.Close(False)
                doc = Nothing
                logger &= "Information{File Closed}"
                closeFile = False
            Catch ex As Exception
                logger &= "Information{" & ex.Message & "}"
            End Try
        End If
        Return logger


    End Function

    ''' <summary>
    ''' doc is ByRef because it is closed here and then reused to open each link in turn.
    ''' </summary>
    Public Shared Function linkcompact(ByRef doc As Document, Optional ByVal deleteviewsStr As String = Nothing, Optional ByVal deletefamily As List(Of String) = Nothing, Optional ByVal excludeViews As String = Nothing, Optional ByVal parlist As List(Of myParameterUpdaterClass) = Nothing,
    Optional ByVal backup As Boolean = False, Optional ByVal ignoreLinks As Boolean = False, Optional ByVal purgeFile As Boolean = False) As String

        ' A null or invalidated document returns a failure entry without touching any file.
        If doc Is Nothing OrElse Not doc.IsValidObject Then
            Return "LinkCompact - Document is NOTHING{Compacting failed}"
        End If
        Dim logger As String = ""
        Dim fec = New FilteredElementCollector(doc)
        Dim ecf = New ElementCategoryFilter(BuiltInCategory.OST_RvtLinks)
        Dim elementTypeCollector = fec.WherePasses(ecf).WhereElementIsElementType()
        Dim revitLinks = elementTypeCollector.ToElements()
        Dim linkFilenames As New List(Of String)
        Dim nestedLinks As New List(Of String)

        ' Top-level link paths are collected before doc is closed, because the link types cannot
        ' be read from it afterwards. Nested links only record their parent's path.
        For Each elem As Element In revitLinks
            Dim curLinkType As RevitLinkType = CType(elem, RevitLinkType)
            If curLinkType.IsNestedLink = True Then
                Dim parentpath As String = ""
                Dim parentLink As RevitLinkType = doc.GetElement(curLinkType.GetParentId())
                Dim parentfilepath As String = Utils.getRevitPath(parentLink, parentpath)
                If nestedLinks.Contains(parentfilepath) = False Then
                    nestedLinks.Add(parentfilepath)
                End If
            Else
                Dim path As String = ""
                Dim curfilepath As String = Utils.stripQuote(Utils.getRevitPath(elem, path))
                linkFilenames.Add(curfilepath)
            End If
        Next

        'compact the file
        Dim mySaveOptions As New SaveOptions
        ' Compact rewrites the file on save. processDeletion runs first, so removed views and
        ' families are not carried into the compacted file.
        mySaveOptions.Compact = True
        Dim myWorksharingSaveAsOptions As New WorksharingSaveAsOptions
        logger &= processDeletion(doc, deleteviewsStr, deletefamily, excludeViews, parlist, purgeFile)
        doc.Save(mySaveOptions)

        ' BasicFileInfo.Extract reads the file on disk. IsLocal marks a local copy of a central
        ' model, which is relinquished and synchronised.
        Dim CentralModelPath As BasicFileInfo = BasicFileInfo.Extract(doc.PathName)
        If CentralModelPath IsNot Nothing AndAlso CentralModelPath.IsLocal = True Then
            Dim relinquishoptions As RelinquishOptions = New RelinquishOptions(True) With {.UserWorksets = True}
            WorksharingUtils.RelinquishOwnership(doc, relinquishoptions, New TransactWithCentralOptions)
            logger &= SyncWithCentral(doc, True, True, True, "ZentaDex - Sync with Central")
        End If
        ' A workshared document is relinquished and saved again, whether or not the sync above
        ' ran.
        If doc.IsWorkshared Then

            'relinquish right away
            Dim myRelinquishOptions As New RelinquishOptions(True)
            myRelinquishOptions.UserWorksets = True
            WorksharingUtils.RelinquishOwnership(doc, myRelinquishOptions, New TransactWithCentralOptions)
            doc.Save(New SaveOptions)

        End If
        ' The path is marked before the links are opened, so a link that links back to this model
        ' is not reopened.
        processedFiles.Add(doc.PathName)
        logger &= "Information{Compacted{" & doc.PathName & "}"
        Try
            doc.Close(False)
            doc = Nothing
            logger &= "Information{File Closed}"
        Catch ex As Exception
            logger &= "Information{" & ex.Message & "}"
        End Try

        If ignoreLinks = False Then
            'open the links and compact those
            For Each link As String In linkFilenames
                ' Each link is marked before it is opened, which stops cycles between mutually
                ' linked files. A link already handled elsewhere is skipped.
                If processedFiles.Contains(link) = False Then
                    logger &= "Information{Nested Link Opened{" & link & "}"
                    processedFiles.Add(link)

                    ' Opened detached from central when backup is False.
                    doc = sharedFileOpen.openDocWithWorksets(link, "", "", detachFromCentral:=(Not backup), openWorksetsConfigOptions:=WorksetConfigurationOption.OpenLastViewed)

                    Try
                        ' purgeFile is forced to False, so only the top-level model can be purged.
                        ' The recursive call closes doc on success, and the Catch closes it on
                        ' failure before rethrowing.
                        logger &= linkcompact(doc, deleteviewsStr, deletefamily, excludeViews, parlist, backup, ignoreLinks:=False, purgeFile:=False)
                    Catch
                        If doc IsNot Nothing Then doc.Close(False)
                        doc = Nothing
                        Throw
                    End Try
                End If
            Next
        End If

        ' Returns the log of this model followed by the logs of each link processed beneath it, in
        ' depth-first order.
        Return logger
    End Function

End Class
