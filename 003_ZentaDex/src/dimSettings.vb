' Revit command that stores the running application and active UI document in shared fields, runs
' Utils.myDocInit on the command data, then opens dimSettingsForm as a modal dialog.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.Architecture
Imports System.Windows.Interop
Imports Autodesk.Revit.DB.Events


''' <summary>
''' Manual mode means Revit opens no transaction for this command, so any model change needs its
''' own.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class dimSettings : Implements IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)

        runmain()
        Return Result.Succeeded
    End Function
    Private Sub runmain()
        Dim myform As New dimSettingsForm

        ' Blocks until the form closes, after which Execute always reports Succeeded.
        myform.ShowDialog()
    End Sub
End Class
