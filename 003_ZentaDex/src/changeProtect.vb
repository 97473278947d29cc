' Implements a Revit command that marks chosen elements as protected from change and keeps their
' ids in a shared in-memory list, saved as a comma-separated string on the project information
' element. Execute fills the shared document and application fields. It then runs main, which
' shows a form and acts on whichever button has focus when the dialog closes: protect, unprotect,
' select or deselect. getProtectedIDs rebuilds the list from the saved string.
' StartProtectionTrigger registers an updater only when the project monitor parameter reads "1".
' setupParams creates the supporting parameters, and it is the first step of protecting.
Imports System.Windows.Forms
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

''' <summary>
''' Manual transaction mode means Revit opens no transaction for this command, so every model edit
''' below is wrapped in its own transStart/transStop pair.
''' </summary>
<TransactionAttribute(TransactionMode.Manual), RegenerationAttribute(RegenerationOption.Manual), JournalingAttribute(JournalingMode.UsingCommandData)>
Public Class changeProtect
	Implements IExternalCommand


	''' <summary>
	''' These shared fields are assigned in Execute and read by the rest of the class, so Execute
	''' must run before the instance methods. mdoc must be set before doc, which is taken from it.
	''' </summary>
	Public Shared mdoc As UIDocument
	Public Shared doc As Document
	Public Shared commandData As ExternalCommandData
	Public Shared uiapp As UIApplication
	Public Shared app As Autodesk.Revit.ApplicationServices.Application


	Public Const Caption As String = "Prevent Changes"
	''' <summary>
	''' Shared list of protected ids that lives across command runs. Protect adds to it, unprotect
	''' removes from it, IsProtected queries it, and getProtectedIDs replaces its contents from the
	''' project parameter.
	''' </summary>
	Public Shared changeProtectedIds As New List(Of ElementId)()
	Public Shared parProjProtect As String = "ChangeMonitor_ZentaDex" ' name of project parameter for owner protection activation
	Public Shared parProjProtectedIDs As String = "ChangeProtectedIds_ZentaDex" ' name of project parameter for protected ID list - not for editing
	Public Shared parElementProtected As String = "ChangeProtected_ZentaDex" ' name of element parameter for protected status

	Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute

		uiapp = commandData.Application
		app = commandData.Application.Application
		mdoc = commandData.Application.ActiveUIDocument
		myDocInit(commandData)
		timedLicenseCheck.regularCheckLicense()
		doc = mdoc.Document
		main()
		transStop(True, False, False)
		Execute = Nothing
	End Function

	''' <summary>
	''' Main evaluation function for the command
	''' </summary>
	Private Sub main()
		setSharedParameterFileToZentaDex(False, True, False)
		setSharedParameterFileToZentaDex(False, False, False)

		' making sure we have a parameter file before continuing
		If mdoc.Document.Application.OpenSharedParameterFile() Is Nothing Then
			MsgBox("You must first set a shared parameter file.")
			Return
		End If

		Dim frm As New changeProtectForm()
		' A nonzero monitor state switches the global flag on. A zero state leaves whatever value
		' the flag already had.
		Dim monitorState = chkMonitorState(parProjProtect, Nothing, Nothing)
		If monitorState <> 0 Then
			Command.changeProtect = True
		End If
		' The action is chosen by the control that holds focus when the form returns OK. If no
		' listed button matches, nothing happens. Any other dialog result only resets the shared
		' parameter file.
		If DialogResult.OK = frm.ShowDialog() Then
			If frm.ActiveControl.Equals(frm.cmdProtect) Then
				protectElements()
			ElseIf frm.ActiveControl.Equals(frm.cmdUnProtect) Then
				unProtectElements()
			ElseIf frm.ActiveControl.Equals(frm.cmdSelect) Then
				selectProtectedElements()
			ElseIf frm.ActiveControl.Equals(frm.cmdDeSelect) Then
				deselectProtectedElements()
			End If
		Else
			setSharedParameterFileToZentaDex(True, False, False)
		End If
	End Sub

	'#region "EventHandlers"

	Public Shared Function StartProtectionTrigger(doc As Document, app As Autodesk.Revit.ApplicationServices.Application) As Boolean
		' The monitor parameter is read with the default "NotSet", and only the exact string "1"
		' enables protection.
		Dim projElem As Element = GetProjectInfoElem(doc, app)
		Dim monProt As String = GetSetParVal(projElem, parProjProtect, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
		If monProt = "1" Then
			Dim updater As New ChangeProtectUpdater(app.ActiveAddInId)
			' The second argument inverts the class filter, so the trigger matches every element
			' class except WallSweep.
			Dim filter As New ElementClassFilter(GetType(WallSweep), True)
			' Errors from registering or adding the trigger are swallowed. Because of this, a
			' repeat call, for example when the updater is already registered, still logs the
			' message and returns True.
			Try
				UpdaterRegistry.RegisterUpdater(updater, True)
			Catch ex As Exception
			End Try
			Try
				UpdaterRegistry.AddTrigger(updater.GetUpdaterId(), filter, Element.GetChangeTypeAny())
			Catch ex As Exception
			End Try
			errorLog("ZentaDex - Element Change Protection enabled", "ZentaDex Information", True, False, 3000, Nothing, Nothing)
			Command.changeProtect = True
			Return True
		Else
			Command.changeProtect = False
			Return False
		End If
	End Function


	Public Shared Function IsProtected(ByVal id As ElementId) As Boolean
		Return changeProtectedIds.Contains(id)
	End Function

	''' <summary>
	''' Convert any current selection into a list of references
	''' </summary>
	''' <returns></returns>
	Private Function selectionToRefs() As List(Of Reference)
		Dim revRefs As System.Collections.Generic.IList(Of Reference) = New List(Of Reference)()
		For Each id As ElementId In MYactiveUIDoc.uidoc.Selection.GetElementIds()
			revRefs.Add(New Reference(MYactiveUIDoc.uidoc.Document.GetElement(id)))
		Next
		Return revRefs
	End Function

	Private Function protectElements()

		' The second getWSIsEditable call, passed True, supplies the owner shown in the message.
		If Not getWSIsEditable("Project Parameters", False, Nothing) Then
			MsgBox("Project Parameters are not editable and therefore Element protection cannot be altered. Current owner is " & getWSIsEditable("Project Parameters", True, Nothing))
			Return False
		End If

		setupParams()

		Dim picks As IList(Of Reference) = Nothing

		Try
			' The filter gets the element parameter name and 0, while unprotect passes 1. Pressing
			' Escape raises OperationCanceledException, which returns Cancelled. main ignores this
			' return value.
			picks = mdoc.Selection.PickObjects(ObjectType.Element, New elementParameterValueSelectionFilter(parElementProtected, 0), "Please pick elements to prevent being CHANGED. ", selectionToRefs())
		Catch ex As Autodesk.Revit.Exceptions.OperationCanceledException
			Return Result.Cancelled
		End Try

		Dim notParams As String = ""

		If picks IsNot Nothing Then
			If 0 < picks.Count() Then

				Dim projElem As Element = GetProjectInfoElem(Nothing, Nothing)
				If Not chkParExists(projElem, parProjProtectedIDs) Then
					setupParams()
				End If
				transStart("Protect Elements from Change", False)
				Dim chngDet As Boolean ' Change detect
				Dim scount As Integer = 0
				Dim ucount As Integer = 0
				Dim ncount As Integer = 0
				Dim addlist As New List(Of ElementId)()
				For Each r As Reference In picks
					Dim elId As ElementId = r.ElementId
					' Ids already in the shared list are skipped, so picking them again is not
					' counted.
					If Not changeProtectedIds.Contains(elId) Then
						Dim el As Element = myGetElement(elId, Nothing)
						' Each picked element has its protected parameter set to "Y". A result of
						' "notfound" means the element lacks the parameter. Any other non-empty
						' result is converted with CInt, and 1 counts as newly protected. For
						' example, three picks where one is already protected and one lacks the
						' parameter give scount 1.
						Dim parResult As String = GetSetParVal(el, parElementProtected, "Y", False, Nothing, False, Nothing, True, -1, chngDet, False, Nothing, False, False)

						If parResult.ToLower() = "notfound" Then
							notParams = notParams & "Unable to protect element " & el.Id.ToString() & " of type: " & el.GetType().ToString() & vbCr & vbLf
						ElseIf Not String.IsNullOrEmpty(parResult) Then
							If CInt(parResult) = 1 Then
								If Not changeProtectedIds.Contains(elId) Then
									scount += 1
									addlist.Add(elId)
								Else
									ucount += 1
								End If
							Else
								ncount += 1

							End If
						End If
					End If

				Next
				' New ids are added to the shared list only after the element transaction closes,
				' so the serialized string below includes them.
				transStop(True, False, False)
				For Each elId As ElementId In addlist
					changeProtectedIds.Add(elId)
				Next
				' Every id is followed by a comma, so ids 101 and 202 give "101,202,", and an
				' empty list gives "". getProtectedIDs relies on this format.
				Dim listString As String = ""
				For i As Integer = 0 To changeProtectedIds.Count() - 1
					listString = listString & changeProtectedIds.Item(i).ToString() & ","
				Next
				' A separate transaction saves the id string and sets the monitor flag to "1",
				' which StartProtectionTrigger checks on a later start.
				transStart("Update Change Protected IDs", False)
				GetSetParVal(projElem, parProjProtectedIDs, listString, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
				GetSetParVal(projElem, parProjProtect, "1", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
				transStop(True, False, False)
				Dim n As Integer = scount
				' n = 1 prints "element" and any other count prints "elements". The total is the
				' whole protected list.
				TaskDialog.Show(Caption, String.Format("{0} new element{1} selected and protected  from changes, {2} in total.", n, If(1 = n, "", "s"), changeProtectedIds.Count))
			End If
		End If
		Return Result.Succeeded
	End Function

	''' <summary>
	''' Mirrors protectElements but calls neither setupParams nor anything that changes the monitor
	''' flag. Only picked ids already in the shared list are processed.
	''' </summary>
	Private Function unProtectElements()

		If Not getWSIsEditable("Project Parameters", False, Nothing) Then
			MsgBox("Project Parameters are not editable and therefore Element protection cannot be altered. Current owner is " & getWSIsEditable("Project Parameters", True, Nothing))
			Return False
		End If


		Dim picks As IList(Of Reference) = Nothing
		Try
			picks = mdoc.Selection.PickObjects(ObjectType.Element, New elementParameterValueSelectionFilter(parElementProtected, 1), "Please pick elements to remove from change prevention. ", selectionToRefs())
		Catch ex As Autodesk.Revit.Exceptions.OperationCanceledException
			Return Result.Cancelled
		End Try

		Dim notParams As String = ""
		If picks IsNot Nothing Then
			If 0 < picks.Count() Then
				transStart("Remove Change Protection", False)
				Dim scount As Integer = 0
				Dim ncount As Integer = 0

				For Each r As Reference In picks
					Dim elId As ElementId = r.ElementId
					If changeProtectedIds.Contains(elId) Then
						Dim el As Element = myGetElement(elId, Nothing)
						' The parameter is set to "N", and a converted result of 0 removes the id
						' from the shared list. Removing is allowed here because the loop walks
						' picks, not the list.
						Dim parResult As String = GetSetParVal(el, parElementProtected, "N", False, Nothing, False, Nothing, True, -1, False, False, Nothing, False, False)
						If parResult.ToLower() = "notfound" Then
							notParams = notParams & "Unable to protect element " & el.Id.ToString() & " of type: " & el.GetType().ToString() & vbCr & vbLf
						ElseIf Not String.IsNullOrEmpty(parResult) Then
							If CInt(parResult) = 0 Then
								scount += 1
								changeProtectedIds.Remove(elId)
							Else
								ncount += 1
							End If
						End If
					End If
				Next
				transStop(True, False, False)

				' The shortened list is serialized in the same trailing-comma format and saved in
				' its own transaction.
				Dim projElem As Element = GetProjectInfoElem(mdoc.Document, app)
				Dim listString As String = ""
				For i As Integer = 0 To changeProtectedIds.Count() - 1
					listString = listString & changeProtectedIds.Item(i).ToString() & ","
				Next
				transStart("Updated Protected IDs", False)
				GetSetParVal(projElem, parProjProtectedIDs, listString, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

				transStop(True, False, False)
				Dim n As Integer = scount
				TaskDialog.Show(Caption, String.Format("{0} element{1} removed from Change  protection, {2} in total.", n, If(1 = n, "", "s"), changeProtectedIds.Count))
			End If
		End If
		Return Result.Succeeded
	End Function


	''' <summary>
	''' Replaces the whole current selection with the protected ids and returns the size of the
	''' selection Revit then reports.
	''' </summary>
	Public Function selectProtectedElements() As Integer
		If changeProtectedIds.Count() = 0 Then
			MsgBox("No items are currently change protected. Nothing to highlight.")
			Return 0
		Else
			MYactiveUIDoc.uidoc.Selection.SetElementIds(changeProtectedIds)
			Return MYactiveUIDoc.uidoc.Selection.GetElementIds().Count
		End If
	End Function

	''' <summary>
	''' Keeps the current selection minus the protected ids. For example, a selection {1,2,3} with
	''' protected {2,9} becomes {1,3}, and the method returns 2.
	''' </summary>
	Public Function deselectProtectedElements() As Integer
		If changeProtectedIds.Count() = 0 Then
			MsgBox("No items are currently protected. Nothing to deselect.")
			Return 0
		Else
			Dim currList As List(Of ElementId) = Nothing
			currList = MYactiveUIDoc.uidoc.Selection.GetElementIds()

			For Each id As ElementId In changeProtectedIds
				If currList.Contains(id) Then
					currList.Remove(id)
				End If
			Next
			MYactiveUIDoc.uidoc.Selection.SetElementIds(currList)
			Return MYactiveUIDoc.uidoc.Selection.GetElementIds().Count
		End If
	End Function

	Public Shared Function getProtectedIDs(doc As Document, app As Autodesk.Revit.ApplicationServices.Application) As Boolean
		Dim projElem As Element = GetProjectInfoElem(Nothing, Nothing)
		' Only the existence of the monitor parameter is tested, not its value. If it is missing,
		' the flag and list are cleared and the method returns False.
		If Not chkParExists(projElem, parProjProtect) Then
			Command.changeProtect = False
			changeProtectedIds.Clear()
			Return False
		End If
		Command.changeProtect = True
		Dim projElemA As Element = GetProjectInfoElem(doc, app)
		Dim idString As String = GetSetParVal(projElemA, parProjProtectedIDs, "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
		changeProtectedIds.Clear()
		' Parsing stops at the first piece that fails Integer.Parse, and that exception is
		' swallowed. "101,202," adds 101 and 202, then fails on the empty last piece. An unread
		' "NotSet" adds nothing.
		Try
			Dim splitstring As String() = idString.Split(","c)
			For i As Integer = 0 To UBound(splitstring)
				changeProtectedIds.Add(New ElementId(Integer.Parse(splitstring(i))))
			Next
		Catch ex As Exception
		End Try

		Return True
	End Function

	'Private Functions-------------------------------------------------------------------------

	''' <summary>
	''' Setup parameters to support change protection
	''' </summary>
	Private Function setupParams() As Boolean
		setSharedParameterFileToZentaDex(False, True, False)
		setSharedParameterFileToZentaDex(False, False, False)
		' making sure we have a parameter file before continuing
		If Not chkDeleteProjParameter(parProjProtectedIDs, False, Nothing) Or Not chkDeleteProjParameter(parProjProtect, False, Nothing) Or Not chkDeleteProjParameter(parElementProtected, False, Nothing) Then
			'this action requires we edit shared parameters or project parameters.
			If Not getWSIsEditable("Shared Parameters", False, Nothing) Then
				MsgBox("Shared Parameters are not editable. Currently owned by " & getWSIsEditable("Shared Parameters", True, Nothing))
				Return False
			End If
			If Not getWSIsEditable("Project Parameters", False, Nothing) Then
				MsgBox("Project Parameters are not editable. Currently owned by " & getWSIsEditable("Project Parameters", True, Nothing))
				Return False
			End If
			Dim projElem As Element = GetProjectInfoElem(MYactiveDoc.doc, MYactiveApp.app) ' projectElement
			If Not getWSIsEditable(projElem.WorksetId, Nothing) Then
				MsgBox("Project Info is not editable and required parameters cannot be assigned. Currently owned by " & getWSOwnerbyId(projElem.WorksetId, Nothing))
				Return False
			End If

			' In one transaction, the id list is defined as text and the monitor as yes/no, and
			' the monitor is set to "1". The element parameter is then bound to the categories
			' from allCatsBindable.
			transStart("Updated Protected IDs", False)
			ParameterChkAddSharedParamToFileForge(parProjProtectedIDs, "ZentaDex", True, True, Nothing, False, False, False, "")
			ParameterChkAddSharedParamToFileForge(parProjProtectedIDs, "ZentaDex", False, True, SpecTypeId.String.Text, True, True, False, "")
			ParameterChkAddSharedParamToFileForge(parProjProtect, "ZentaDex", False, True, SpecTypeId.Boolean.YesNo, True, False, False, "")

			chkCreateSharedProjectParameterForge(parProjProtect, True, SpecTypeId.Boolean.YesNo, True, False, BuiltInParameterGroup.INVALID)

			ParameterChkAddSharedParamToFileForge(parElementProtected, "ZentaDex", False, True, SpecTypeId.Boolean.YesNo, False, False, False, "")
			chkCreateSharedProjectParameterForge(parProjProtectedIDs, True, SpecTypeId.String.Text, True, True, BuiltInParameterGroup.INVALID)
			GetSetParVal(projElem, parProjProtect, "1", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

			Dim catSet As CategorySet = allCatsBindable(False, 2, False)
			ParameterGetSharedDefinition(parElementProtected, "")
			chkCreateSharedProjectParameterAndAssociateToProjectOrCatsForge(parElementProtected, True, SpecTypeId.String.Text, True, Nothing, False, True, catSet, "", False, BuiltInParameterGroup.INVALID, False, "")
			Command.changeProtect = True
			' The monitor was set to "1" just above in this transaction, so this call registers
			' the updater right away.
			StartProtectionTrigger(MYactiveDoc.doc, MYactiveApp.app)
			transStop(True, False, False)
		End If
		' make it so we only use the ZentaDex parm file
		setSharedParameterFileToZentaDex(True, False, False)
		' Also returns True when all parameters already existed and nothing was created.
		Return True

	End Function


End Class
