''' <summary>
''' Clears warnings raised while transactions commit when running in batch mode, so they do not halt
''' unattended processing. OnStartup hooks checkWarnings to the FailuresProcessing event, and
''' OnShutdown unhooks it. The handler acts only when batch mode is on and the updater is not
''' suspended. Any failures left after the warnings are deleted are then resolved in one call.
''' </summary>
<Autodesk.Revit.Attributes.TransactionAttribute(Autodesk.Revit.Attributes.TransactionMode.Manual), Autodesk.Revit.Attributes.JournalingAttribute(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class Application_FailuresProcessing
	Implements Autodesk.Revit.UI.IExternalApplication

	Public Function OnStartup(application As Autodesk.Revit.UI.UIControlledApplication) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalApplication.OnStartup
		AddHandler application.ControlledApplication.FailuresProcessing, AddressOf checkWarnings
		Return Autodesk.Revit.UI.Result.Succeeded
	End Function
	Public Function OnShutdown(application As Autodesk.Revit.UI.UIControlledApplication) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalApplication.OnShutdown
		RemoveHandler application.ControlledApplication.FailuresProcessing, AddressOf checkWarnings
		Return Autodesk.Revit.UI.Result.Succeeded
	End Function

	Public Shared Sub checkWarnings(sender As Object, e As Autodesk.Revit.DB.Events.FailuresProcessingEventArgs)
		' When the updater is suspended or batch mode is off, failures are left to Revit's normal
		' handling.
		If Not Command.suspendUpdater AndAlso Command.batchMode Then
			Dim accessor As Autodesk.Revit.DB.FailuresAccessor = e.GetFailuresAccessor
				accessor.DeleteAllWarnings()
			' The message list is read after the warnings are deleted, so only what is left is
			' resolved.
			Dim foundList As IList(Of Autodesk.Revit.DB.FailureMessageAccessor) = accessor.GetFailureMessages
				' ResolveFailures runs only when something is left. For example, a commit with
				' three warnings and no errors deletes the three and skips this call.
				If foundList.Count > 0 Then
					accessor.ResolveFailures(foundList)
				End If
		End If
	End Sub
End Class
