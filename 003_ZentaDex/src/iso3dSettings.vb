' Revit external command that initialises shared document state through Utils.myDocInit, then
' shows iso3dSettingsForm modally and returns Succeeded whatever the dialog result.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

<Transaction(TransactionMode.Manual)> <Regeneration(RegenerationOption.Manual)> <Journaling(JournalingMode.UsingCommandData)>
Public Class iso3dSettings
    Implements IExternalCommand
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        Utils.myDocInit(commandData)

        Using frm As New iso3dSettingsForm
            ' ShowDialog blocks until the form closes, and the Using block then disposes it.
            frm.ShowDialog()
        End Using

        Return Result.Succeeded
    End Function

End Class
