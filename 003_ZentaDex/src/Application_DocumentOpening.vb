''' <summary>
''' Runs before Revit opens a document. On the first opening of the session it loads the time
''' tracker's configuration. Outside batch mode it then logs the opening and, for project files, may
''' ask the user whether to go on. OnStartup adds the shared AppDocOpening handler to
''' DocumentOpening, and OnShutdown removes it.
''' </summary>
<Autodesk.Revit.Attributes.TransactionAttribute(Autodesk.Revit.Attributes.TransactionMode.Manual), Autodesk.Revit.Attributes.JournalingAttribute(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class Application_DocumentOpening
	Implements Autodesk.Revit.UI.IExternalApplication
	Public Shared mdoc As Autodesk.Revit.UI.UIDocument, uiapp As Autodesk.Revit.UI.UIControlledApplication, commandData As Autodesk.Revit.UI.ExternalCommandData, app As Autodesk.Revit.ApplicationServices.Application

	Public Function OnStartup(application As Autodesk.Revit.UI.UIControlledApplication) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalApplication.OnStartup
		AddHandler application.ControlledApplication.DocumentOpening, AddressOf AppDocOpening
		Return Autodesk.Revit.UI.Result.Succeeded
	End Function
	Public Function OnShutdown(application As Autodesk.Revit.UI.UIControlledApplication) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalApplication.OnShutdown
		RemoveHandler application.ControlledApplication.DocumentOpening, AddressOf AppDocOpening
		Return Autodesk.Revit.UI.Result.Succeeded
	End Function

	Public Shared Sub AppDocOpening(ByVal sender As Object, ByVal args As Autodesk.Revit.DB.Events.DocumentOpeningEventArgs)
		' The timeKeepingTested flag makes the configuration read happen once. The sender is
		' stored as the active application before that read runs.
		If timetracker.timeKeepingTested = False Then
			MYactiveApp.app = sender
			timetracker.timeTrackerReadConfig()
			timetracker.timeKeepingTested = True
		End If
		If Not Command.batchMode Then
			timetracker.timesheet("Document Opening", True)

			' Only project documents get the version prompt. Families and other document types
			' open without it.
			If args.DocumentType = Autodesk.Revit.DB.DocumentType.Project Then

				Dim last As String = Utils.chkRevitfileVersionMatches(args.PathName)
				' An empty string means there is nothing to report. Any other value is shown to
				' the user as the version the file was last saved in.
				If last <> "" Then
					' Any answer other than Yes cancels the opening through args.Cancel.
					If vbYes <> MsgBox("This file was last saved in " & last & ". Continue opening?", vbYesNo) Then
						args.Cancel()
					End If
				End If
			End If
		End If

	End Sub


End Class
