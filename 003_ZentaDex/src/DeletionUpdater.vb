Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB

''' <summary>
''' Deletion protection: deleteProtect registers it with a deletion trigger, and deleting an
''' element that deleteProtect lists as protected posts an error against it, so the deletion is
''' refused and rolled back.
''' </summary>
Public Class DeletionUpdater
    Implements IUpdater

    Shared _appId As AddInId
    Private _updaterId As UpdaterId
    Private _failureId As FailureDefinitionId

    Public Sub New(addInId As AddInId)
        _appId = addInId
        ' Constant GUIDs let Revit match registered triggers and failures to this updater each
        ' session.
        _updaterId = New UpdaterId(_appId, New Guid("555815be-1370-4557-916b-54a27f86addb"))
        _failureId = New FailureDefinitionId(New Guid("48342195-3056-45e0-aaed-9a100f6b8caf"))
        If ControlledApplication.GetFailureDefinitionRegistry().FindFailureDefinition(_failureId) Is Nothing Then
            FailureDefinition.CreateFailureDefinition(_failureId, FailureSeverity.Error, "Error: A Deletion Protected Element cannot be deleted.")
        End If
    End Sub

    Public Sub Execute(data As UpdaterData) Implements IUpdater.Execute
        If data.GetDocument().IsFamilyDocument OrElse Not Command.deletionMonitored Then Return
        Dim doc As Document = data.GetDocument()
        For Each id As ElementId In data.GetDeletedElementIds()
            If deleteProtect.IsProtected(id) Then
                Dim fm As New FailureMessage(_failureId)
                fm.SetFailingElement(id)
                doc.PostFailure(fm)
            End If
        Next
    End Sub

    Public Function GetAdditionalInformation() As String Implements IUpdater.GetAdditionalInformation
        Return "Prevent deletion of selected elements."
    End Function

    Public Function GetChangePriority() As ChangePriority Implements IUpdater.GetChangePriority
        Return ChangePriority.FloorsRoofsStructuralWalls
    End Function

    Public Function GetUpdaterId() As UpdaterId Implements IUpdater.GetUpdaterId
        Return _updaterId
    End Function

    Public Function GetUpdaterName() As String Implements IUpdater.GetUpdaterName
        Return "ZentaDex Deletion Protector"
    End Function
End Class
