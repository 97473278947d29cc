' Shows the dockable pane identified by a fixed GUID, mirroring HideDockableWindow, and reports
' success with no document change under ReadOnly mode.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB

Namespace DockableDialog

    <Autodesk.Revit.Attributes.Transaction(TransactionMode.ReadOnly)> _
    Public Class ShowDockableWindow
        Implements IExternalCommand
        Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

            ' Built anew on each run; the GUID must equal the hide command's, or the two commands
            ' target different panes.
            Dim id As New DockablePaneId(New System.Guid("{D7C963CE-B7CA-426A-8D51-6E8254D21157}"))

            'This command is used to show the dockable pane.
            commandData.Application.GetDockablePane(id).Show()


            Return Result.Succeeded
        End Function
    End Class
End Namespace
