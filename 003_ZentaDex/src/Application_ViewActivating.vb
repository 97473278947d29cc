' Keeps the add-in's shared active-document state in step with the view the user switches to. It
' also sets up per-document monitors whenever a different document becomes active.
' AppViewActivating is attached to ViewActivating in OnStartup and detached in OnShutdown. It
' compares the new view's document with MYactiveDoc.doc, and only on a change does it refresh the
' UI document, application, user name and revision monitor values. For project documents it then
' ensures a temporary shared project parameter exists and, if that succeeds, starts the revision,
' protection and view-naming triggers.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
<Autodesk.Revit.Attributes.TransactionAttribute(Autodesk.Revit.Attributes.TransactionMode.Manual), Autodesk.Revit.Attributes.JournalingAttribute(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class Application_ViewActivating
	Implements Autodesk.Revit.UI.IExternalApplication
	Public Shared mdoc As Autodesk.Revit.UI.UIDocument, uiapp As Autodesk.Revit.UI.UIControlledApplication, commandData As Autodesk.Revit.UI.ExternalCommandData, app As Autodesk.Revit.ApplicationServices.Application

	Public Function OnStartup(application As Autodesk.Revit.UI.UIControlledApplication) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalApplication.OnStartup
		AddHandler application.ViewActivating, AddressOf AppViewActivating
		Return Autodesk.Revit.UI.Result.Succeeded
	End Function
	Public Function OnShutdown(application As Autodesk.Revit.UI.UIControlledApplication) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalApplication.OnShutdown
		RemoveHandler application.ViewActivating, AddressOf AppViewActivating
		Return Autodesk.Revit.UI.Result.Succeeded
	End Function

	Public Shared Sub AppViewActivating(ByVal sender As Object, ByVal args As Autodesk.Revit.UI.Events.ViewActivatingEventArgs)
		Dim doc As Document = args.NewActiveView.Document
		Dim currView As View = doc.ActiveView
		' If the document has no active view yet, the view being activated is used. If neither
		' exists, the handler stops.
		If currView Is Nothing Then currView = args.NewActiveView
		If currView Is Nothing Then Return
		' Switching between views of the same document skips everything below, so setup runs once
		' per change of document, not once per view.
		If Not ExtensionsModule.myEquals(MYactiveDoc.doc, doc) Then
			MYactiveUIDoc.uidoc = New UIDocument(doc)
			MYactiveDoc.doc = doc
			MYactiveApp.app = MYactiveDoc.doc.Application
			Command.revitUserName = MYactiveApp.app.Username
			revisionMonitor.setRevisionAndFamilyMonitorValues()
			Utils.initTrans(True)
			'Wenn Familiendokument:
			If doc.IsFamilyDocument Then
				MYactiveFam.famDoc = MYactiveDoc.doc
			End If

			'Wenn Projektarbeiten:
			If Not doc.IsFamilyDocument Then
				'Set Sharedparameterfile to zentadex and back
				Utils.setSharedParameterFileToZentaDex(False, True, False)
				Utils.setSharedParameterFileToZentaDex(False, False, False)
				Utils.getProjParameterDefinition("TempLPar_ZentaDex", False, True)
				' If the temporary parameter cannot be created, the shared parameter file is still
				' switched back before returning, and no monitoring or protection triggers are
				' started.
				If Utils.chkCreateSharedProjectParameterForge("TempLPar_ZentaDex", True, SpecTypeId.Length, True, True, BuiltInParameterGroup.INVALID) = False Then
					Utils.setSharedParameterFileToZentaDex(True, False, False)
					Return
				End If
				Utils.setSharedParameterFileToZentaDex(True, False, False)

				revisionMonitor.StartRevisionAndFamilyTrigger(doc, Nothing, sender)
				' Each protection trigger starts only when its getProtectedIDs call returns True
				' for this document.
				If deleteProtect.getProtectedIDs(doc, MYactiveApp.app) Then
					deleteProtect.StartProtectionTrigger(doc, MYactiveApp.app, False)
				End If
				If changeProtect.getProtectedIDs(doc, MYactiveApp.app) Then
					changeProtect.StartProtectionTrigger(doc, MYactiveApp.app)
				End If
				iso3dSettingsForm.startViewNamingUpdater(False, False)
			End If
		End If
	End Sub
End Class
