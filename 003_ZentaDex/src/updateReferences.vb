' Updates external file references stored inside closed Revit files so that they point at files
' found under a chosen folder. main asks for the files to update and a search folder, saving each
' choice only after it is made. It lists every file below that folder once, then calls
' resolveLinkedDocs for each selected file and concatenates the returned report rows into one log
' box. resolveLinkedDocs reads the file's transmission data, matches each reference by file name
' through getFile, records the new path as the desired reference data and writes the data back to
' the file. Option Compare Text makes the string equality in getFile case-insensitive.
Option Compare Text

Imports System.IO
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Collections.Generic

<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class updateReferences
    Implements IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared mcommandData As ExternalCommandData
    Public Shared abort As Boolean = False
    Public Shared proceed As Boolean = False
    Public Shared copiedFiles As List(Of String) = New List(Of String)
    Public Shared processedFiles As List(Of String) = New List(Of String)
    Public Shared overWrite As Boolean = True

    Public Shared lastmem As Long = 0

    Function Execute(commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        ' mcommandData and mdoc are shared, so they keep the values from the latest run.
        mcommandData = commandData
        Dim app As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument       'UIDocument

        Utils.myDocInit(commandData)

        main()

    End Function

    Private Sub main()

        Dim lastFolderPath As String = ""
        Dim lastFileName As String = ""

        ' With False the stored value is read into the variable; the True calls further down write
        ' it back once a selection has been made.
        getSetStrVar("UpdRef", lastFolderPath, "FileFolder", False)
        getSetStrVar("UpdRef", lastFileName, "FileName", False)

        Dim UpdateFiles As String()
        ' UpdateFiles receives every selected path; the returned name is kept only for saving as
        ' the next default.
        lastFileName = browseForFile(lastFileName, lastFolderPath, "Select File(s) to have Links updated", True, False, "Revit", "rvt", True, UpdateFiles)

        ' No selection ends the command before any settings are saved.
        If UpdateFiles Is Nothing Then Exit Sub
        If UpdateFiles.Count = 0 Then Exit Sub

        Dim bCancel As Boolean = False
        If bCancel Then Exit Sub

        'let's save these off now that a successful file path has been chosen 
        getSetStrVar("UpdRef", lastFolderPath, "FileFolder", True)
        getSetStrVar("UpdRef", lastFileName, "FileName", True)

        Dim newPath As String = ""
        getSetStrVar("UpdRef", newPath, "NewPath", False)
        ' bCancel is set when the user cancels the folder dialog.
        newPath = browseForFolder(newPath, "Select folder containing missing links", bCancel)

        If bCancel Then Exit Sub

        'let's save this off now that a successful file path has been chosen
        getSetStrVar("UpdRef", newPath, "NewPath", True)

        Dim msg As String = ""
        Dim logTitle As String = ""

        logTitle = "Reference Update"
        ' The search folder is scanned recursively once here, so each reference lookup is an
        ' in-memory scan of this array rather than a search on disk.
        Dim fi As FileInfo() = Utils.findfiles(newPath, "*", IO.SearchOption.AllDirectories, True, True)

        For i As Integer = 0 To UpdateFiles.GetUpperBound(0)
            ' Utils.authCounter can end the loop early, in which case the remaining selected files
            ' are not processed.
            If Not Utils.authCounter(3, 4, i) Then Exit For
            msg = msg & Me.resolveLinkedDocs(UpdateFiles(i), fi)
        Next

        ' All the files' rows are shown together in one box whose columns are named by the
        ' "Message{Exi Ref{Info{New Ref" header string.
        Utils.advancedErrorlogbox(msg, logTitle, "OK", "{", "}", "Message{Exi Ref{Info{New Ref", False, "CHANGE LINK LOCATION", False, 2, 0, 0, "No references were updated", False, True, Nothing, True, False, True, "AELResult", False, False, Nothing, False, Nothing, False)

    End Sub

    ''' <summary>
    ''' Returns the report rows for one host file, or Nothing when the file is missing or has no
    ''' transmission data; Nothing adds nothing to the caller's message.
    ''' </summary>
    Private Function resolveLinkedDocs(filePath As String, fi As FileInfo()) As String

        If Not File.Exists(filePath) Then
            MsgBox("File " & filePath & " does not exist")
            Exit Function
        End If

        ' Files open in Revit are refused because the change is written straight to the file on
        ' disk.
        If Utils.isDocumentOpen(filePath) Then
            Return "FAILED: File{" & filePath & "{is currently open in Revit. Document must be closed}"
        End If

        ' This value is used below as the prefix for references stored with a relative path.
        Dim shrtFilePath As String = Utils.getFileNameOrPath(filePath, True)

        ' A non-Nothing result is the mismatch text; the file is reported and not changed.
        Dim tmpmsg As String = Utils.chkRevitfileVersionMatches(filePath)
        If tmpmsg IsNot Nothing Then
            Return "Unable to process{" & filePath & "{Incompatible Revit Version{" & tmpmsg & "}"
        End If

        Dim modelPath As ModelPath =
            ModelPathUtils.ConvertUserVisiblePathToModelPath(filePath)

        ' Transmission data is read from the file without opening it as a document; Nothing leads
        ' to the dialog in the Else branch.
        Dim td As TransmissionData =
            TransmissionData.ReadTransmissionData(modelPath)

        Dim resultStr1 As String = "Processing{" & filePath & "}"

        If Not td Is Nothing Then

            Dim externalFileReferenceIds As ICollection(Of ElementId) =
              td.GetAllExternalFileReferenceIds()

            For Each referenceId As ElementId In externalFileReferenceIds

                ' The path compared here is the one saved in the file, not a path resolved at load
                ' time.
                Dim extRef As ExternalFileReference =
                  td.GetLastSavedReferenceData(referenceId)

                Dim refType As ExternalFileReferenceType =
                  extRef.ExternalFileReferenceType

                ' Only these reference types are repointed; any other type falls through without a
                ' report row.
                Select Case refType
                    Case ExternalFileReferenceType.RevitLink, _
                            ExternalFileReferenceType.CADLink, _
                            ExternalFileReferenceType.Decal, _
                            ExternalFileReferenceType.RasterImage, _
            ExternalFileReferenceType.Toposolid

                        ' Only the file name is kept, so folders are ignored; for example a saved
                        ' path ending in site.dwg matches any site.dwg found anywhere under the
                        ' search folder.
                        Dim shrtNewFilePath As String = Utils.getFileNameOrPath(ModelPathUtils.ConvertModelPathToUserVisiblePath(extRef.GetPath()), False)
                        Dim fis As List(Of FileInfo) = getFile(fi, shrtNewFilePath)
                        If Not fis Is Nothing AndAlso fis.Count >= 1 Then
                            ' When several found files share the name, the first one in the order
                            ' findfiles returned is used.
                            Dim newFilePath As String = fis(0).FullName
                            Dim tmp As String = Nothing
                            ' The version check runs only on paths containing ".rvt"; other files
                            ' are accepted as they are.
                            If fis(0).FullName.ToLower.Contains(".rvt") Then
                                tmp = Utils.chkRevitfileVersionMatches(fis(0).FullName)
                            End If

                            If tmp IsNot Nothing Then
                                resultStr1 = resultStr1 & "Unable to process{" & newFilePath & "{Incompatible Revit Version{" & tmp & "}"
                            Else
                                Dim userstr As String = ModelPathUtils.ConvertModelPathToUserVisiblePath(extRef.GetPath())
                                Dim newPathstr As String = ""
                                ' For relative references the host prefix is joined to the saved
                                ' path, so the comparison below is made against a full path.
                                If extRef.PathType = PathType.Relative Then
                                    newPathstr = shrtFilePath
                                End If

                                ' Both sides are lower-cased, so a path that already points at the
                                ' found file is reported and left as it is.
                                If Not (newPathstr & userstr).ToLower.Equals(fis(0).FullName.ToLower) Then
                                    Dim newModelPath As ModelPath =
                                        ModelPathUtils.ConvertUserVisiblePathToModelPath(fis(0).FullName)

                                    Dim shouldReload As Boolean = False

                                    ' Only references whose status is NotFound are set not to
                                    ' reload; every other status requests a reload.
                                    Select Case extRef.GetLinkedFileStatus
                                        Case LinkedFileStatus.Loaded, LinkedFileStatus.Unloaded
                                            shouldReload = True
                                        Case LinkedFileStatus.NotFound
                                            shouldReload = False
                                        Case Else
                                            shouldReload = True
                                    End Select

                                    'What difference does this reload flag make anyway?
                                    'the save as keeps the loaded/unloaded status of the file.
                                    'so it's not clear why this is necessary.
                                    td.SetDesiredReferenceData(referenceId, newModelPath, extRef.PathType, shouldReload)

                                    resultStr1 = resultStr1 & "Replaced{" & userstr & "{with{" & fis(0).FullName & "}"
                                Else
                                    resultStr1 = resultStr1 & "File found and path already correct{" & fis(0).FullName & "}"
                                End If
                            End If
                        Else
                            resultStr1 = resultStr1 & "File not found in new location{" & shrtNewFilePath & "}"
                        End If
                End Select
            Next

            ' Don't forget to mark the data as modified. 
            ' We want to reload the updated models:

            td.IsTransmitted = True

            Try
                ' A write failure becomes a FAILED row instead of stopping the other files in the
                ' batch.
                TransmissionData.WriteTransmissionData(
                  modelPath, td)
                resultStr1 = resultStr1 & "Updated link information}"
            Catch ex As Exception
                resultStr1 = resultStr1 & "FAILED: Unable to update{" & filePath & "{" & ex.Message & "}"
            End Try
            ' The extra "}" ends this file's block of rows in the combined report.
            Return resultStr1 & "}"

        Else
            ' After this dialog the function returns Nothing, so the file adds no rows to the
            ' report.
            TaskDialog.Show("Unload Links",
                    "The document does not have any transmission data")
        End If
    End Function

    ''' <summary>
    ''' Returns every entry whose Name equals fileName without regard to case, because of Option
    ''' Compare Text; the result is an empty list rather than Nothing when there is no match.
    ''' </summary>
    Shared Function getFile(fi As FileInfo(), fileName As String) As List(Of FileInfo)
        Dim fis As List(Of FileInfo) = New List(Of FileInfo)
        For i As Integer = 0 To fi.GetUpperBound(0)
            If fi(i).Name = fileName Then
                fis.Add(fi(i))
            End If
        Next
        getFile = fis
    End Function

End Class
