' Runs the Revit performance adviser rules that the user ticks in a dialog and shows the elements
' each rule flags in a find form. Execute stores the command's application, document and UI
' document in shared fields, runs main, then calls transStop. main pairs each adviser rule with a
' checkbox by position and calls GetProblemElements for every ticked rule. It builds one delimited
' string of rows from the results, then splits that string and hands it to the find form.
' GetProblemElements executes a single rule and returns its failing element ids, plus grouped ids
' when a failure names a pair.
#Region "Imports"
Imports System.Windows.Threading
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
#End Region ' Imports

<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class checkperformance
	Implements IExternalCommand

	Public Shared mdoc As UIDocument
	Public Shared app As Application
	Public Shared commandData As ExternalCommandData
	Private Shared uiapp As UIApplication

	Public Function Execute(
	  commandData As ExternalCommandData,
	  ByRef message As String,
	  elements As ElementSet) As Result _
	  Implements IExternalCommand.Execute


		app = commandData.Application.Application
		Dim doc As Document = commandData.Application.ActiveUIDocument.Document
		mdoc = commandData.Application.ActiveUIDocument
		uiapp = commandData.Application
		myDocInit(commandData)
		timedLicenseCheck.regularCheckLicense()

		Dim returnResult As Result

		main(doc)

		transStop(True, False, False)

		Return returnResult

	End Function


	''' <summary>
	''' Returns the built row string, which is empty when the dialog is not confirmed or no ticked
	''' rule yields a listable element.
	''' </summary>
	Function main(ByVal doc As Document) As String

		Dim rtnstr As String = ""
		Dim ids As ICollection(Of ElementId) = Nothing

		Dim rid As PerformanceAdviserRuleId
		PurgeTool.GetPerformanceAdvisorRuleId("e8c63650-70b7-435a-9010-ec97660c1bda", rid)
		Dim ff As New checkPerformanceForm

		If ff.ShowDialog = System.Windows.Forms.DialogResult.OK Then

			Dim v = 0
			' The rule at position v in GetAllRuleIds is matched to the control named "cb" & v, so
			' cb0 belongs to the first rule and the form's checkboxes must follow the same order.
			For Each ruleID In PerformanceAdviser.GetPerformanceAdviser().GetAllRuleIds()
				Dim cb As CheckBox = TryCast(formControls.getControl("cb" & v, ff.Controls), CheckBox)
				v = v + 1

				If cb.Checked = True Then
					Dim name = PerformanceAdviser.GetPerformanceAdviser().GetRuleName(ruleID)
					' A fresh list is made for each rule because GetProblemElements appends to it
					' rather than replacing it.
					Dim probIDS As New List(Of ICollection(Of ElementId))

					If GetProblemElements(ruleID, doc, ids, probIDS) Then

						' ids holds every failing element of the rule; probIDS holds every
						' non-empty failure when any failure of the rule named exactly two elements.
						If ids.count > 0 Then
							' For example, failures naming 1, 1 and 3 elements contain no pair, so
							' the five ids are listed here one row each.
							If probIDS.Count = 0 Then
								Dim pr As Integer = 0
								Dim idsAsList = ids.ToList
								Dim elemstr = ""
								' Only indexes 0 to 100 are examined, so with 250 ids at most 101
								' rows are produced; pr counts only the rows actually written.
								For i = 0 To Math.Min(ids.Count - 1, 100)
									Dim elem = myGetElement(idsAsList(i), Nothing)
									If elem Is Nothing Then Continue For
									Dim v1 = TryCast(elem, View)
									Dim ef As Family = TryCast(elem, Family)
									Dim ename = ""
									If v1 IsNot Nothing Then
										' Names containing "{" are skipped because "{" separates
										' fields in the row string and would shift the columns.
										If v1.Name.Contains("{") Then Continue For
										' Each row has four fields (name, type, id and "Icon")
										' joined by "{", and "}" closes the row.
										ename = v1.Name & "{" & v1.ViewType.ToString & "{" & v1.Id.ToString & "{Icon}"
										pr = pr + 1
									ElseIf ef IsNot Nothing Then
										If Not String.IsNullOrWhiteSpace(ef.Name) Then
											ename = ef.Name & "{" & "Family" & "{" & ef.Id.ToString & "{Icon}"
											pr = pr + 1
										End If
									Else
										If Not String.IsNullOrWhiteSpace(elem.Name) Then
											ename = elem.Name & "{" & elem.GetType.ToString & "{" & elem.Id.ToString & "{Icon}"
											pr = pr + 1
										End If
									End If
									elemstr = elemstr & ename
								Next

								' The rule's header row carries the listed row count and -1 in the
								' id field and is placed before its element rows; a rule with
								' nothing listable adds no text.
								If pr > 0 Then rtnstr = rtnstr & name & " - problem elements count{" & pr & "{-1{Icon}" & elemstr

							Else ' >1 Elements
								Dim pr As Integer = 0
								Dim elemstr = ""
								' Each failure becomes one row named after its first
								' element, with all its ids in the id field.
								For Each elemIds As List(Of ElementId) In probIDS
									' All ids of the failure go into one field, so the row refers
									' to the whole group.
									Dim eidstring = myIDListToString$(elemIds)
									' The row's name and type come from the group's first id only;
									' if that element cannot be fetched, the whole group is
									' dropped.
									Dim elem = myGetElement(elemIds(0), Nothing)
									If elem Is Nothing Then Continue For
									Dim v1 = TryCast(elem, View)
									Dim ef As Family = TryCast(elem, Family)
									Dim ename = ""
									If v1 IsNot Nothing Then
										If v1.Name.Contains("{") Then Continue For
										ename = v1.Name & "{" & v1.ViewType.ToString & "{" & eidstring & "{Icon}"
										pr = pr + 1
									ElseIf ef IsNot Nothing Then
										If Not String.IsNullOrWhiteSpace(ef.Name) Then
											ename = ef.Name & "{" & "Family" & "{" & eidstring & "{Icon}"
											pr = pr + 1
										End If
									Else
										If Not String.IsNullOrWhiteSpace(elem.Name) Then
											ename = elem.Name & "{" & elem.GetType.ToString & "{" & eidstring & "{Icon}"
											pr = pr + 1
										End If
									End If
									elemstr = elemstr & ename
								Next

								If pr > 0 Then rtnstr = rtnstr & name & " - problem elements count{" & pr & "{-1{Icon}" & elemstr

							End If
						End If
					End If
				End If
			Next
			' Rows are split on "}" and fields on "{"; the find form is then closed and reopened
			' with the resulting table.
			Dim fields = stringToArray(rtnstr, False, "}", "{", -1, -1)
			Command.killFindform()
			Command.showfindform(New UIApplication(MYactiveApp.app), fields, True)
		End If

		Return rtnstr
	End Function

	''' <summary>
	''' Returns True after the rule runs, or False when Revit raises an InternalException;
	''' problemIDs is reset before the Try, so on False the caller still holds an empty collection.
	''' </summary>
	Public Shared Function GetProblemElements(ruleID As PerformanceAdviserRuleId,
		ByVal doc As Document,
		ByRef problemIDs As ICollection(Of ElementId),
		ByRef probIDS As List(Of ICollection(Of ElementId))
	) As Boolean

		problemIDs = New List(Of ElementId)
		Try
			' Run the selected rules

			' Array to store one rule
			Dim ruleIds As IList(Of PerformanceAdviserRuleId)
			ruleIds = New List(Of PerformanceAdviserRuleId)
			ruleIds.Add(ruleID)
			Dim oneFailureMsgs As IList(Of FailureMessage)
			oneFailureMsgs = PerformanceAdviser.GetPerformanceAdviser().ExecuteRules(doc, ruleIds)
			Dim pids As List(Of ElementId) = New List(Of ElementId)
			Dim groups As New List(Of ICollection(Of ElementId))
			Dim hasPair As Boolean = False
			If oneFailureMsgs.Count > 0 Then
				For i As Integer = 0 To oneFailureMsgs.Count - 1
					pids = oneFailureMsgs(i).GetFailingElements()
					' Every failure's elements are added to problemIDs whether or not grouping
					' applies; for failures naming 1, 2 and 0 elements, problemIDs gets three ids
					' and, because one failure is a pair, two groups are kept.
					problemIDs = myConcat(problemIDs.ToList, pids)
					' Failures are kept as groups when any failure names exactly two elements.
					If pids.Count > 0 Then groups.Add(pids)
					If pids.Count = 2 Then hasPair = True
				Next
			End If
			' Groups are added only after all failures have been seen, because one pair anywhere
			' decides grouping for the whole rule.
			If hasPair Then probIDS.AddRange(groups)

			Dim ct = 0
			For Each aa In probIDS
				ct = ct + aa.Count
			Next
		Catch ex As Autodesk.Revit.Exceptions.InternalException
			Return False
		End Try
		Return True

	End Function


End Class
