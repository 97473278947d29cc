' Helpers for a Revit external command that rename exported view images, list predefined DWG, DXF
' and IFC export setup names as text, delete files by wildcard, and copy a model together with its
' Revit links into one save folder. linkcopyold copies each link, reloads it from the copy, saves
' and closes the host, then opens each copied link and repeats the same steps on it. Its result is
' a log string of brace-delimited records such as "Information{...}" and "Failure{...}". The
' class-level collections copiedFiles and processedFiles are shared across those recursive calls,
' so each file is copied and processed only once per run. Option Compare Text makes Like and =
' comparisons case-insensitive.
Option Compare Text
#Region "Namespaces"
Imports System.IO
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes

Imports System.Windows.Forms
Imports BIM.IFC.Export.UI
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports BIM.IFC
Imports RTF = Autodesk.Revit.DB.ReportingTypeFlags
Imports ZentaDex.ExtensionsModule
Imports System.Windows.Media.TextFormatting
Imports System.Linq
#End Region

Partial Public Class outofhours
    Implements IExternalCommand


    Enum sheetSelection
        All
        Sheets
        Unplaced
    End Enum

    ''' <summary>
    ''' renames an exported view image file (Number - name - family - view.jpg) to the new file name
    ''' </summary>
    ''' <param name="savepath">location of files</param>
    ''' <param name="newname">new file name</param>
    ''' <param name="v">view object to get family and view name from</param>
    ''' <param name="retNewFile">new fully qualified file name</param>
    ''' <param name="append">value to append to save file name</param>
    Public Shared Function renameImageFile(ByVal savepath As String, ByVal newname As String, v As Autodesk.Revit.DB.View, Optional ByRef retNewFile As String = Nothing, Optional append As String = "") As String
        Dim newfile = ""
        Dim oldfile = ""
        ' The view's element type supplies the FamilyName that the export tool puts into the image
        ' name it writes.
        Dim vtype As ElementType = myGetElement(v.GetTypeId, v.Document)
        ' Example: savepath "C:\out\", newname "A101", family "Floor Plan", view "Level 1" gives
        ' "C:\out\A101 - Floor Plan - Level 1.jpg". savepath must already end with a separator,
        ' because it is joined by plain concatenation.
        oldfile = savepath + newname + " - " + vtype.FamilyName + " - " + v.Name + ".jpg"
        newfile = savepath + myValidFileName(newname, "-") + ".jpg"
        If Not String.IsNullOrWhiteSpace(append) Then
            ' The suffix goes before the extension, so "A101.jpg" with append "_x" becomes
            ' "A101_x.jpg". Replace removes every ".jpg" in the full path, not only the last one.
            newfile = newfile.Replace(".jpg", "") + myValidFileName(append, "-") + ".jpg"
        End If
        ' retNewFile is set before any existence check, so the caller gets the target name even
        ' when the rename fails.
        retNewFile = newfile

        If Not System.IO.File.Exists(oldfile) Then
            ' As a fallback, the top folder is searched for names starting with newname. The match
            ' is used only when exactly one file is found. With zero or several matches, oldfile
            ' stays unchanged and the next check reports it missing.
            Dim myFiles As FileInfo() = findfiles(savepath, newname + "*", SearchOption.TopDirectoryOnly, False, False)
            If myFiles.Count = 1 Then
                oldfile = myFiles(0).FullName
            End If

        End If

        If Not System.IO.File.Exists(oldfile) Then
            MsgBox("Was unable to find '" + oldfile + "'.")
            ' The function is declared As String, so these Boolean results reach the caller as the
            ' strings "True" or "False".
            Return False
        End If

        ' File.Move does not overwrite, so an existing target must be removed first or the move
        ' would throw.
        If System.IO.File.Exists(newfile) Then
            'delete existing file
            Try
                System.IO.File.Delete(newfile)
            Catch ex As Exception
                MsgBox("Unable to delete and '" + newfile + "'.")
                Return False
            End Try
        End If

        Try
            System.IO.File.Move(oldfile, newfile)
            Return True
        Catch ex As Exception
            MsgBox("Failed move of image file '" + oldfile)
            Return False
        End Try

    End Function
    Public Shared Function getDWGExportNames(doc As Document) As String
        ' A null document falls back to the active document. The output is a heading followed by
        ' one line per setup name, each passed through wrap with ",".
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim DWGExportNames As List(Of String) = DWGExportOptions.GetPredefinedSetupNames(doc)

        Dim s As String = "DWG predefined Export Names" & vbNewLine
        For Each n As String In DWGExportNames
            s = s & wrap(n, False, False, ",") & vbNewLine
        Next
        Return s
    End Function

    Public Shared Function getDXFExportNames(doc As Document) As String
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim DXFExportNames As List(Of String) = DXFExportOptions.GetPredefinedSetupNames(doc)
        Dim s As String = "DXF predefined Export Names" & vbNewLine
        For Each n As String In DXFExportNames
            s = s & wrap(n, False, False, ",") & vbNewLine
        Next
        Return s
    End Function


    Public Shared Function getIFCExportNames(m_IFCExportConfigMap As myIFCExportConfigurationsMapOverrides) As String

        Dim s As String = "IFC predefined Export Names" & vbNewLine
        ' Built-in IFC configurations are listed first. Saved configuration names follow under a
        ' second heading.
        For Each c As BIM.IFC.Export.UI.IFCExportConfiguration In myIFCExportConfigurationsMapOverrides.getIFCBuiltInConfigurations.Values
            s = s & wrap(c.Name, False, False, ",") & vbNewLine
        Next
        Dim savedConfigurationNames As New List(Of String)
        s = s & vbNewLine & "Saved IFC Export Names" & vbNewLine
        ' This call fills savedConfigurationNames through the list argument. Its return value is
        ' ignored, and only the names are used.
        myIFCExportConfigurationsMapOverrides.getIFCConfiguration("zz", MYactiveDoc.doc, savedConfigurationNames)
        For Each n As String In savedConfigurationNames
            s = s & wrap(n, False, False, ",") & vbNewLine
        Next
        Return s

    End Function

    Public Shared Function deleteFiles(path As String, wild As String) As Boolean


        Dim Folder As New DirectoryInfo(path)
        With Folder
            Dim SearchOption As SearchOption
            SearchOption = System.IO.SearchOption.AllDirectories
            ' This second assignment replaces the first, so only the top folder is searched.
            SearchOption = IO.SearchOption.TopDirectoryOnly
            Dim ErrMsg As String = ""
            Dim myfiles As FileInfo() = Folder.GetFiles(wild, SearchOption)
            ' An empty match is logged and still counts as success.
            If myfiles.Length = 0 Then
                ErrMsg = ErrMsg & "No files to delete in " & path & " folder." & vbCrLf
                writelog(ErrMsg, "", False, False, False, False, False, False)
                Return True
            End If
            Dim deleted As Integer = 0
            For Each file As FileInfo In myfiles
                ' A file must match wild both as a GetFiles pattern and as a Like pattern. Under
                ' Option Compare Text the Like match ignores case.
                If UCase(file.Name) Like wild Then
                    ' Read-only files are skipped without a log entry. A failed delete is logged,
                    ' and the loop moves on to the next file.
                    If file.IsReadOnly = False Then
                        Try
                            file.Delete()
                            ErrMsg = ErrMsg & "Deleted: " & path & "\" & file.Name & vbCrLf
                            deleted = deleted + 1
                        Catch ex As Exception
                            writelog(ex.Message & ex.StackTrace, "", False, False, False, False, False, False)
                        End Try

                    End If
                End If
            Next

            ' Returns True however many files were deleted.
            Return True
        End With

    End Function 'deleteFiles

    Public Shared Function linkcopyold(ByRef doc As Document, savepath As String, fullpathname As String,
                                       relativePath As String, Optional appendVersion As String = "",
                                       Optional nestedCall As Boolean = False,
                                       Optional deleteviewsStr As String = Nothing,
                                       Optional deletefamily As List(Of String) = Nothing,
                                       Optional excludeViews As String = Nothing,
                                       Optional parList As List(Of myParameterUpdaterClass) = Nothing,
                                       Optional ignoreLinks As Boolean = False,
                                       Optional purgeFile As Boolean = False) As String

        'work around method for Revit link reload functionality
        '1. find revit links in doc, get file location and read it to master path if it is fully qualified from main file location (not sharrepoint)
        '2. File.copy(file,savepath+file)
        '3. save file
        '4. Document.LoadFrom(string modelPath, Autodesk.Revit.DB.WorksetConfiguration worksetConfig)

        linkcopyold = ""
        ' Stays True while doc is open. Every path that closes doc sets it to False, and the link
        ' loop runs only after that.
        Dim bKeepDocumentOpen As Boolean = True
        ' With no savepath given, the host's own folder is used.
        Dim shortfilename = getFileNameOrPath(fullpathname, True, False)
        If savepath Is Nothing Then savepath = shortfilename
        Dim longfilename = getFileNameOrPath(fullpathname, False, True)
        ' The version suffix is added only on the top call. Nested calls open the copied link,
        ' whose name already carries the suffix from the link copy step. Example: Main.rvt with
        ' "_v2" saves as Main_v2.rvt, and its link is saved and reopened as Link_v2.rvt without a
        ' second suffix.
        If nestedCall = False Then longfilename = longfilename + appendVersion

        Dim fext As String = ".rvt"
        If doc IsNot Nothing AndAlso doc.IsFamilyDocument Then fext = ".rfa"
        longfilename = longfilename + fext

        ' move the linked file
        ' then update links
        Dim lto As New ElementCategoryFilter(BuiltInCategory.OST_RvtLinks)


        ' Collects link types (element types, not instances) in the Revit links category.
        Dim links As IList(Of Element) = (New FilteredElementCollector(doc).WherePasses(lto).WhereElementIsElementType.ToElements)
        Dim linkedfiles As New List(Of String)
        Dim nestedFiles As New List(Of String)


        Dim sp = savepath

        If Not ignoreLinks Then
            For Each e As Element In links
                Dim r As RevitLinkType = e

                'nested links, not relinquished
                If r.IsNestedLink Then
                    Dim lt As RevitLinkType = doc.GetElement(r.GetParentId)
                    Dim p = ""
                    Dim pn = Utils.getRevitPath(lt, p)
                    If Not nestedFiles.Contains(pn) Then
                        nestedFiles.Add(pn)
                    End If
                Else
                    'current working directory could have been link file was moved assume it was copied to the same directory
                    Dim RevitinkFullPath = stripQuote(Utils.getRevitPath(e, ""))

                    ' Target name is the link's file name plus the suffix, stored under the save
                    ' folder.
                    Dim revitLinkName = getFileNameOrPath(RevitinkFullPath, False, True) + appendVersion + ".rvt"
                    sp = savepath
                    ' If the link already points at the target file and that file exists, it is
                    ' refreshed from the same name in the relativePath folder. Otherwise the
                    ' link's current file is copied to the target. copiedFiles stops a target from
                    ' being copied twice across recursive calls.
                    If RevitinkFullPath.Equals(sp + revitLinkName) And System.IO.File.Exists(sp + revitLinkName) Then
                        If Not copiedFiles.Contains(sp + revitLinkName) Then

                            copiedFiles.Add(sp + revitLinkName)
                            System.IO.File.Copy(addSlashtoFolder(getFileNameOrPath(relativePath, True, False)) + revitLinkName, sp + revitLinkName, True)
                            linkcopyold = linkcopyold & "Information{File Copied{" & getFileNameOrPath(relativePath, True, False) + revitLinkName & "{" & sp + revitLinkName & "}"
                        End If
                    Else
                        If Not copiedFiles.Contains(sp + revitLinkName) Then

                            copiedFiles.Add(sp + revitLinkName)
                            System.IO.File.Copy(RevitinkFullPath, sp + revitLinkName, True)
                            linkcopyold = linkcopyold & "Information{File Copied{" & RevitinkFullPath & "{" & sp + revitLinkName & "}"
                        End If
                    End If
                    ' Every non-nested link is queued for later processing and reloaded from its
                    ' target copy, even when an earlier call already copied that file.
                    linkedfiles.Add(sp + revitLinkName)
                    TryCast(e, RevitLinkType).LoadFrom(ModelPathUtils.ConvertUserVisiblePathToModelPath(sp + revitLinkName), Nothing)
                    linkcopyold = linkcopyold & "Information{Link Reloaded From{" & sp + revitLinkName & "}"
                End If
            Next
        End If

        ' Saves over any existing file, compacted. A workshared model is saved as a new central.
        Dim saveas As New SaveAsOptions
        saveas.OverwriteExistingFile = True
        saveas.Compact = True

        Dim wsao As New WorksharingSaveAsOptions()
        If doc.IsWorkshared Then
            wsao.SaveAsCentral = True
            saveas.SetWorksharingOptions(wsao)
        End If

        ' Deletions run before SaveAs, so they are part of the saved copy.
        linkcopyold = linkcopyold & processDeletion(doc, deleteviewsStr, deletefamily, excludeViews, parList, purgeFile)

        Try
            doc.SaveAs(savepath + longfilename, saveas)
            ' After saving as central, all elements and user worksets are released and the model
            ' is saved again, so the new central is left unowned.
            If doc.IsWorkshared Then
                Dim roption = New RelinquishOptions(True)
                roption.UserWorksets = True
                WorksharingUtils.RelinquishOwnership(doc, roption, New TransactWithCentralOptions())
                doc.Save(New Autodesk.Revit.DB.SaveOptions)
            End If
        Catch ex As Exception
            ' On a save failure, the document is closed without saving and the function returns
            ' the log so far. The links are not processed.
            linkcopyold = linkcopyold & "Failure{" & ex.Message & "}"
            doc.Close(False)
            doc = Nothing
            linkcopyold = linkcopyold & "Information{Document Closed}"
            bKeepDocumentOpen = False
            Exit Function
        End Try

        ' Syncs with central when the saved folder differs from the folder returned by
        ' getRevitProjectPath.
        If Not getFileNameOrPath(doc.PathName, True, False).Equals(getRevitProjectPath(doc, False)) Then
            linkcopyold = linkcopyold & SyncWithCentral(doc, True, True, True, "ZentaDex - Sync with Central")
        End If


        ' Recording the saved path stops the link loop of this call or any outer call from
        ' reopening this file.
        processedFiles.Add(savepath + longfilename)
        linkcopyold = linkcopyold & "Information{Saved{" & savepath + longfilename & "}"

        ' Always True here, so the host is closed before any link is opened.
        If (bKeepDocumentOpen) Then
            Try
                doc.Close(False)
                doc = Nothing

                linkcopyold = linkcopyold & "Information{Document Closed}"
                bKeepDocumentOpen = False
            Catch ex As Exception
                linkcopyold = linkcopyold & "Information{" & ex.Message & "}"
            End Try
        End If

        If Not ignoreLinks Then
            ' If closing failed, the flag stays True and link processing is skipped with a note.
            If Not bKeepDocumentOpen Then
                For Each s As String In linkedfiles
                    If Not processedFiles.Contains(s) Then

                        linkcopyold = linkcopyold & "Information{Nested Link Opened{" & s & "}"
                        processedFiles.Add(s)

                        ' Each queued link copy is opened once with its worksets and processed by
                        ' a recursive call. nestedCall True stops a second suffix, and ignoreLinks
                        ' False lets that call handle the link's own links.
                        doc = sharedFileOpen.openDocWithWorksets(s, "", "", False, True, False, True, False, "", True, True, WorksetConfigurationOption.OpenLastViewed)
                        Try
                            linkcopyold = linkcopyold & linkcopyold(doc, savepath, doc.PathName, relativePath, appendVersion, True, deleteviewsStr, deletefamily, excludeViews, parList, False, purgeFile)
                        Catch
                            ' Closes the link document opened here before rethrowing, so a failed
                            ' nested call does not leave it open.
                            If doc IsNot Nothing Then doc.Close(False)
                            doc = Nothing
                            Throw
                        End Try
                    End If
                Next

            Else
                linkcopyold = linkcopyold & "Information{Linked file processing not possible on current project}"
            End If
        Else
            linkcopyold = linkcopyold & "Information{Links ignored}"
        End If
    End Function


    ''' <summary>
    ''' Answers Revit's ICentralLockedCallback when the central model is locked. It returns the flag
    ''' given to the constructor, which defaults to False, meaning do not wait.
    ''' </summary>
    Private Class SynchLockCallback
        Implements Autodesk.Revit.DB.ICentralLockedCallback
        Private mkpWaiting As Boolean = False
        Public Function ShouldWaitForLockAvailability() As Boolean Implements Autodesk.Revit.DB.ICentralLockedCallback.ShouldWaitForLockAvailability
            Return mkpWaiting
        End Function

        Public Sub New(Optional ByVal keepWaiting As Boolean = False)
            mkpWaiting = keepWaiting
        End Sub

    End Class
End Class
''' <summary>
''' Holds one parameter entry of the parList that linkcopyold passes to processDeletion. Operation
''' defaults to an empty string.
''' </summary>
Public Class myParameterUpdaterClass
    Public Property Name As String
    Public Property ValueStr As String
    Public Property Operation As String = ""
End Class
