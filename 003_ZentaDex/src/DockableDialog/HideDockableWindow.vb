' Hides the dockable pane identified by a fixed GUID and reports success; ReadOnly transaction
' mode keeps the command from modifying the document.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Namespace DockableDialog

    <Autodesk.Revit.Attributes.Transaction(TransactionMode.ReadOnly)> _
    Public Class HideDockableWindow
        Implements IExternalCommand


        Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
            ' Must match the id in ShowDockableWindow so both commands act on the same pane.
            Dim id As New DockablePaneId(New System.Guid("{D7C963CE-B7CA-426A-8D51-6E8254D21157}"))
            'This command is used to hide the dockable pane.
            commandData.Application.GetDockablePane(id).Hide()

            Return Result.Succeeded
        End Function
    End Class
End Namespace
