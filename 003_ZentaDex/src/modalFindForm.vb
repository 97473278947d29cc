' Revit external command that runs setup and a license check, then shows the find form, returning
' any exception's message to Revit as a failed result.
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes


<TransactionAttribute(TransactionMode.Manual), RegenerationAttribute(RegenerationOption.Automatic)>
Public Class modalFindForm
    Implements IExternalCommand

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        ' Called outside the Try, so exceptions here bypass the message handling below.
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Try
            Dim b As UIApplication = commandData.Application
            Command.showfindform(b, Nothing, False)
            Return Result.Succeeded
        Catch e As System.Exception
            message = e.Message
            Return Result.Failed
        End Try
    End Function


End Class
