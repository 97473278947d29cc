' Provides a Revit external command that starts license registration and stores the active UI
' document in a shared field. If no license file exists, old request files are archived and the
' user details dialog opens. Otherwise the user is asked whether to request a new file, and on Yes
' both request and license XML files are archived before the dialog runs. archiveLicenseFiles
' renames matching files to a .bak name. askForDetails loops over a details form until the user
' cancels, imports a license file, or moves on to a license request form.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes

<Transaction(TransactionMode.Manual)> _
<Journaling(JournalingMode.NoForceCollaborate)> _
Public Class Register
    Implements IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Application
    Public Shared commandData As ExternalCommandData
    Public Shared slist As New SortedList

    Public Function Execute(ByVal commandData As ExternalCommandData, _
                            ByRef message As String, _
                            ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        Dim revitApp As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim revitDoc As Document = commandData.Application.ActiveUIDocument.Document

        mdoc = commandData.Application.ActiveUIDocument

        If System.IO.File.Exists(Command.licenseFile) = False Then
            Call archiveLicenseFiles("request")
            Execute = askForDetails(Nothing)

        Else
            ' Answering No or Cancel skips all work and leaves Execute with its default value.
            Select Case MsgBox("License file already exists. Request a new file?", MsgBoxStyle.YesNoCancel)
                Case MsgBoxResult.Yes
                    ' Or does not short-circuit, so both archive calls run even when the first
                    ' fails.
                    If (archiveLicenseFiles("request") = False Or archiveLicenseFiles("license") = False) Then
                        MsgBox("Archiving of old license files has failed. You will may need to remove the old license files manually.")
                    End If
                    Execute = askForDetails(Nothing)
            End Select
        End If


    End Function

    ''' <summary>
    ''' wild is a file-name prefix, so "request" matches request*.xml in Command.arData. Any
    ''' existing .bak copy is deleted first, because File.Move throws when the target exists, and
    ''' then each file is renamed to name.xml.bak. On the first failure the function reports it and
    ''' returns False, leaving files already handled archived. It returns True when nothing matched.
    ''' </summary>
    Public Function archiveLicenseFiles(ByVal wild As String) As Boolean
        'This  function is helpful when deleting a license file 
        'but the ZentaDex technician sends a new file with the same name.
        'This should avoid overwrite errors

        Dim oldLicenseFiles() As System.IO.FileInfo = Utils.findfiles(Command.arData, wild & "*.xml", System.IO.SearchOption.TopDirectoryOnly, True, False)
        If oldLicenseFiles Is Nothing = False Then
            For Each oldLicenseFile As System.IO.FileInfo In oldLicenseFiles
                If System.IO.File.Exists(oldLicenseFile.FullName & ".bak") Then
                    Try
                        System.IO.File.Delete(oldLicenseFile.FullName & ".bak")
                    Catch ex As Exception
                        MsgBox("Unable to delete old license archive file: " & oldLicenseFile.FullName & ".bak")
                        Return False
                    End Try
                End If
                Try
                    System.IO.File.Move(oldLicenseFile.FullName, oldLicenseFile.FullName & ".bak")
                Catch ex As Exception
                    MsgBox("Unable to archive old license file: " & oldLicenseFile.FullName & ".bak")
                    Return False
                End Try
            Next
            Return True
        Else
            Return True
        End If

    End Function

    Public Shared Function askForDetails(Optional ByRef licenseFile As String = Nothing) As Boolean
        Dim lForm As New UserDetailsForm
        Do
            ' On Retry the empty branch falls to Loop, so the details form is shown again.
            If lForm.ShowDialog = DialogResult.Retry Then
                ' Fall through and check for cancel so as not to jump to the requets form file form
            ElseIf lForm.DialogResult = DialogResult.Cancel Then
                Return False
            ElseIf lForm.ActiveControl.Name.Equals(lForm.cmdBrowse.Name) Then
                Dim tmpLicenseFile As String

                tmpLicenseFile = Utils.browseForFile("", "", "Select license file", True, False, "XML", "xml", False, Nothing)
                ' The test matches "License" or "license" anywhere in the path. For example,
                ' C:\in\license01.xml is copied to arData & "license01.xml". File.Copy throws if
                ' that name already exists, and the catch reports it before the loop shows the
                ' form again.
                If tmpLicenseFile.Contains("icense") AndAlso System.IO.File.Exists(tmpLicenseFile) Then
                    Try
                        System.IO.File.Copy(tmpLicenseFile, Command.arData & tmpLicenseFile.Split("\").Last)
                        MsgBox("License file copied to: " & Command.arData & tmpLicenseFile.Split("\").Last)
                        licenseFile = Command.arData & tmpLicenseFile.Split("\").Last
                        Return True
                    Catch ex As Exception
                        MsgBox("File copy failed" & vbCrLf & ex.Message)
                    End Try
                Else
                    MsgBox("File must be named license****.xml to be considered valid.")
                End If
            Else
                ' Any other result leaves the loop for the request form, and only its OK makes the
                ' function return True.
                Exit Do
            End If
        Loop
        ' Response is either something else of LicenseRequest = OK
        Dim lrForm As New LicenseRequestForm(Command.isMelrolin)
        If lrForm.ShowDialog = DialogResult.OK Then
            Return True
        Else
            Return False
        End If


    End Function
End Class
