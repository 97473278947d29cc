' Revit external command that stores the active UI document in a shared field, initialises Utils
' with the command data, then makes a single Utils.writelog call and reports success.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.Windows

<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class openlogfile
    Implements IExternalCommand
    ''' <summary>
    ''' Shared, so the UIDocument set on each run stays reachable from other code after Execute
    ''' returns.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim uiapp As UIApplication = commandData.Application
        Dim app As Autodesk.Revit.ApplicationServices.Application = uiapp.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)
        ' Both text arguments are empty and only the last of the six flags is True.
        Utils.writelog("", "", False, False, False, False, False, True)

        Return Result.Succeeded
    End Function
End Class
