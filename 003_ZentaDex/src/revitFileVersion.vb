Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' File Version/Updater: the Revit File Scanner lists the versions of the project and family files
''' in a folder and updates, moves, deletes or exports them.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class revitFileVersion
    Implements IExternalCommand

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Using frm As New RevitFileVersionForm
            frm.ShowDialog()
        End Using
        Return Result.Succeeded
    End Function
End Class
