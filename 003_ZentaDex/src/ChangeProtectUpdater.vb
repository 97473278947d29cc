#Region "Namespaces"
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
#End Region ' Namespaces

''' <summary>
''' This class does the actual work of change protection of modeling elements
''' </summary>
Public Class ChangeProtectUpdater
    Implements IUpdater, IDisposable

    ''' <summary>
    ''' Shared, so each new instance overwrites the add-in id for all instances.
    ''' </summary>
    Shared _appId As AddInId
    Private _updaterId As UpdaterId
    Private _failureId As FailureDefinitionId = Nothing
    Private _updaterId1 As UpdaterId
    Private _failureId1 As FailureDefinitionId = Nothing

    ''' <summary>
    ''' Construct an instance of the updater.
    ''' </summary>
    ''' <param name="addInId">
    ''' Add-In id obtained from the ControlledApplication or UIControlledApplication.
    ''' </param>
    Public Sub New(addInId As AddInId)
        _appId = addInId
        ' A constant GUID lets Revit match registered triggers to this updater each session.
        _updaterId = New UpdaterId(_appId,
            New Guid("6f453eba-4b9a-40df-b637-eb72a9ebf009"))

        ' This fixed GUID identifies the warning that Execute posts against each protected
        ' element.
        _failureId1 = New FailureDefinitionId(New System.Guid("33ba8315-e031-493f-af92-4f417b6ccf71"))

        Dim app = MYactiveControlledApp.app

        ' Registers the warning only when the registry lacks this id, so a later instance
        ' reuses the existing definition.
        If ControlledApplication.GetFailureDefinitionRegistry() _
                .FindFailureDefinition(_failureId1) Is Nothing Then
            ' Warning severity lets the user dismiss the message and keep the change; nothing
            ' is rolled back.
            FailureDefinition.CreateFailureDefinition(
                _failureId1,
                FailureSeverity.Warning,
                "Warning: Change affects a Change Protected Element.")
        End If

    End Sub

    ''' <summary>
    ''' Posts a warning for every modified or deleted element that is change protected.
    ''' </summary>
    ''' <param name="data">
    ''' Data about the changes that triggered the updater.
    ''' </param>
    Public Sub Execute(data As UpdaterData) Implements IUpdater.Execute

        ' only project documents are checked

        If Not data.GetDocument().IsFamilyDocument Then

        Else
            ' Family documents are skipped; only project documents continue.
            Return
        End If
        If Command.changeProtect = False Then Return
        ' Checking stops only when the project monitor state is False; other states fall
        ' through.
        If Utils.chkMonitorState(changeProtect.parProjProtect, data.GetDocument(), Nothing) = momState.[False] Then Return

        Dim doc As Document = data.GetDocument()
        Dim app As Autodesk.Revit.ApplicationServices.Application = doc.Application

        ' loop thru modified and deleted elements and warn about protected ones
        For Each id As ElementId In data.GetModifiedElementIds().Concat(data.GetDeletedElementIds())

            ' Deleted ids are checked as well, so removing a protected element also warns,
            ' with one message per protected id.
            If changeProtect.IsProtected(id) Then
                Dim fm As New FailureMessage(_failureId1)
                fm.SetFailingElement(id)
                doc.PostFailure(fm)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Return additional information about this updater
    ''' </summary>
    Public Function GetAdditionalInformation() As String Implements IUpdater.GetAdditionalInformation
        Return "Prevent changes to selected elements."
    End Function

    ''' <summary>
    ''' Return the priority of the updater
    ''' </summary>
    Public Function GetChangePriority() As ChangePriority Implements IUpdater.GetChangePriority
        ' how quickly does the updater need to respond to change
        Return ChangePriority.FloorsRoofsStructuralWalls
    End Function

    ''' <summary>
    ''' Return the id of this updater
    ''' </summary>
    Public Function GetUpdaterId() As UpdaterId Implements IUpdater.GetUpdaterId
        Return _updaterId

    End Function

    ''' <summary>
    ''' Return a short non-localized name for this updater
    ''' </summary>
    Public Function GetUpdaterName() As String Implements IUpdater.GetUpdaterName
        Return "ZentaDex Change Protector"
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Private disposedValue As Boolean
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
        End If

        disposedValue = True
    End Sub

End Class
