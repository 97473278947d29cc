' Revit command that initialises the shared document state, runs the license check, then shows
' quickSelectForm modally.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
<CLSCompliant(False)> _
<Transaction(TransactionMode.Manual)> _
<Journaling(JournalingMode.NoCommandData)> _
Public Class quickSelect
    Implements IExternalCommand
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Dim qf As New quickSelectForm
        ' ShowDialog blocks until the form closes, so the form's work happens inside this command;
        ' it is disposed right after.
        qf.ShowDialog()
        qf.Dispose()
        Return Nothing
    End Function

End Class
