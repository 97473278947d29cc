' Revit command that initialises the shared document state, runs the periodic license check, and
' shows the QuickSelect form through Command.showQSform. Exceptions from showing the form become a
' failed result carrying their message; the license check runs outside the Try.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB

<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
Public Class modalQSForm
    Implements IExternalCommand
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Try
            Command.showQSform(commandData.Application)
            Return Result.Succeeded

        Catch ex As Exception
            message = ex.Message
            Return Result.Failed
        End Try

    End Function
End Class
