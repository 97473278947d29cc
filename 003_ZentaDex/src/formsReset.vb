' Revit command that, after a Yes/No prompt, deletes every value under the current user's
' Software\VB and VBA Program Settings\ZentaDex\Forms registry key, which is where VB's
' SaveSetting stores its values, and then reports either success or the exception text. Subkeys
' and the key itself are left in place.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.UI
Imports Microsoft.Win32

<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual),
Journaling(JournalingMode.UsingCommandData)>
Public Class formsReset
    Implements IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result _
        Implements Autodesk.Revit.UI.IExternalCommand.Execute

        If MsgBox("Reset all ZentaDex form locations?", vbYesNo) = vbYes Then
            ' The key is opened writable so that its values can be deleted. OpenSubKey returns
            ' Nothing when the key is absent, and the exception that follows inside the Try shows
            ' Reset Failed.
            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZentaDex\Forms", True)
            Try
                deleteRegistryValueKeys(key)
                MsgBox("ZentaDex form locations set to defaults.")
            Catch ex As Exception
                MsgBox("Reset Failed" + vbCrLf + ex.Message)
            Finally
                If key IsNot Nothing Then key.Close()
            End Try
        End If

    End Function

    Public Shared Function deleteRegistryValueKeys(start As RegistryKey) As RegistryKey
        ' GetValueNames returns an array taken before the loop, so deleting values inside it does
        ' not disturb the iteration.
        For Each subvalue In start.GetValueNames
            start.DeleteValue(subvalue)
        Next

    End Function

End Class
