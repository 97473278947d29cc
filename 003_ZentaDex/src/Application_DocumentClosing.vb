''' <summary>
''' Logs a timesheet entry each time Revit is about to close a document, except in batch mode.
''' OnStartup subscribes the shared AppDocClosing handler to the application's DocumentClosing
''' event, and OnShutdown removes that same handler. The handler only records the event and does not
''' cancel the close.
''' </summary>
<Autodesk.Revit.Attributes.TransactionAttribute(Autodesk.Revit.Attributes.TransactionMode.Manual), Autodesk.Revit.Attributes.JournalingAttribute(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class Application_DocumentClosing
	Implements Autodesk.Revit.UI.IExternalApplication
	Public Shared mdoc As Autodesk.Revit.UI.UIDocument, uiapp As Autodesk.Revit.UI.UIControlledApplication, commandData As Autodesk.Revit.UI.ExternalCommandData, app As Autodesk.Revit.ApplicationServices.Application
	'Wird bei Closing des app geöffnet 

	Public Function OnStartup(application As Autodesk.Revit.UI.UIControlledApplication) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalApplication.OnStartup
		AddHandler application.ControlledApplication.DocumentClosing, AddressOf AppDocClosing
		Return Autodesk.Revit.UI.Result.Succeeded
	End Function
	Public Function OnShutdown(application As Autodesk.Revit.UI.UIControlledApplication) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalApplication.OnShutdown
		RemoveHandler application.ControlledApplication.DocumentClosing, AddressOf AppDocClosing
		Return Autodesk.Revit.UI.Result.Succeeded
	End Function

	Public Shared Sub AppDocClosing(ByVal sender As Object, ByVal args As Autodesk.Revit.DB.Events.DocumentClosingEventArgs)
		' In batch mode nothing is written, so unattended runs add no closing entries to the
		' timesheet.
		If Command.batchMode = False Then timetracker.timesheet("Document Closing", True)

	End Sub
End Class
