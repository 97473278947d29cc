' Provides two Revit external commands for view graphics. The first lists every filter applied to
' each view as a "{"-delimited row holding view details and the filter's graphic overrides. It
' then either opens the views the user picks or copies one row's filter overrides to the other
' listed views that use the same filter. The second applies one set of element overrides to the
' crop boundary of each cropped view the user selects. Those overrides come either from the active
' view's crop box or from a line weight the user enters. Both commands call myDocInit and
' regularCheckLicense before main and call transStop after it.
Imports System.Runtime.InteropServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class viewFilters
	Implements IExternalCommand
	Public Shared mdoc As Autodesk.Revit.UI.UIDocument
	Public Shared app As Autodesk.Revit.ApplicationServices.Application
	Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData
	Public Shared WL, WH As Double 'entity lines
	Public Shared L As Double
	Public Shared WallTHickness As Double
	Public Shared outFile As String 'file location for text output of view stuffs to import to excel
	''' <summary>
	''' Stores the application and active UI document in the shared fields before main runs, because
	''' the Shared viewExport reads mdoc.
	''' </summary>
	Public Overloads Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
		app = commandData.Application.Application
		Dim doc As Autodesk.Revit.DB.Document = commandData.Application.ActiveUIDocument.Document
		mdoc = commandData.Application.ActiveUIDocument
		myDocInit(commandData)
		regularCheckLicense()

		main()

		transStop()
	End Function
	Sub main()
		viewExport()
	End Sub
	''' <summary>
	''' Builds one row per view/filter pair and shows the rows in a selectable dialog. A null views
	''' argument scans every view in the document, and a null filtIds keeps every filter. Returns
	''' True only on the path that opens views.
	''' </summary>
	Public Shared Function viewExport(Optional ByVal views As List(Of Element) = Nothing, Optional ByVal filtIds As List(Of ElementId) = Nothing) As Boolean
		If views Is Nothing Then
			views = New FilteredElementCollector(mdoc.Document).OfClass(GetType(View)).ToElements()
		End If
		Dim viewcount As Integer = 0
		' Column order matches the fields appended to each row below, so index 0 is the filter
		' name and index 1 is the view id.
		Dim heading As String = "Filter Name{View ID" & "{" & "View Name" & "{" & "Is Template" & "{" & "View Type" & "{" & "View Scale" & "{" & "Controlling Template" & "{"
		Dim sep As String = ""
		Dim theData As String
		For Each v As View In views
			If Not authCounter(3, 20, viewcount) Then Exit For
			' GetFilters throws for view types that cannot hold filters, so those views are
			' skipped.
			Try
				v.GetFilters()
			Catch ex As System.Exception
				Continue For
			End Try
			' A name containing the field separator would shift every later column when rows are
			' split, so such views are left out.
			If Not v.Name.Contains("{") Then
				' For example, a plan with id 123 named Level 1 at scale 100 with no template
				' gives "123{Level 1{False{FloorPlan{100{NA{" after the filter name.
				Dim viewdata As String = v.Id.IntegerValue.ToString & "{" & v.Name & "{" & v.IsTemplate & "{" & v.ViewType.ToString() & "{" & v.Scale.ToString & "{"

				Dim template As Boolean = False
				If v.ViewTemplateId.Equals(ElementId.InvalidElementId) Then 'view has no template
					viewdata += "NA{" 'no template for this viewdata
				Else
					template = True
					Dim temp As View = myGetElement(v.ViewTemplateId)
					' Filters are template-controlled unless VIS_GRAPHICS_FILTERS appears among
					' the template's non-controlled parameters. The template name is shown only
					' when the template really controls them.
					For Each pid As ElementId In temp.GetNonControlledTemplateParameterIds 'cycle through the template view parameters to see if VIS_GRAPHICS_FILTERS is a controlled parameter
						If "VIS_GRAPHICS_FILTERS" = getBuiltInParameterName(pid.IntegerValue) Then 'this parameter is not controlled by the template
							template = False
							Exit For
						End If
					Next
					If template Then
						viewdata += temp.Name & "{"
					Else
						viewdata += "NA{" 'no template for this viewdata
					End If
				End If
				For Each i As ElementId In v.GetFilters()
					If filtIds Is Nothing OrElse filtIds.Contains(i, New elementIDComparer) Then 'if filters ids are provided then only provide those
						' When the template controls filters, the row closes straight after the
						' view data with no override columns.
						If template Then

							theData = theData & myGetElement(i).Name & "{" & viewdata & "}"
						Else
							Dim ogs As OverrideGraphicSettings = v.GetFilterOverrides(i)
							' sep starts empty and is appended to the heading after the loop, so
							' the heading carries whatever the formatter leaves in it.
							Dim ogstring As String = desOptsForm.ogsToString2019on(New List(Of OverrideGraphicSettings) From {ogs}, sep, False, True)
							theData = theData & myGetElement(i).Name & "{" & viewdata & ogstring
						End If
					End If
				Next

			End If
		Next
		Dim opts(2) As String
		Utils.initArray(opts, 250)
		' theData stays Nothing when no view contributed a row, and that case gets the no-filters
		' message.
		If theData IsNot Nothing Then
			' Menu entries are label{tag} pairs split into a two-column array for the context
			' menu.
			Dim val As String = "Apply as default{ASTA}Select All{SelectAll}Select None{SelectNone}Export to Excel{ExportToExcel"
			Dim valArr(,) As String = Utils.stringToArray(val, False)
			Dim cms As New dynamicCMS(valArr, "cmsPurge", True)
			Dim opt As String = advancedErrorlogbox(theData, "View Filter Usage. Select Views to open", "OPEN", "{", "}", heading & sep, True, "VIEW FILTER SETTINGS DIALOG", True, 1, 0, 0, , True, , opts, True, True, True, "vf", False, False, cms)	'view list format is View Name, ViewId, Ref Sheet List
			' A dialog result of "2" ends the command without acting on any selection.
			If opt <> "2" Then
				Dim data(,) As String = Utils.stringToArray(opt)
				' Choosing a context menu entry switches to override copying, using the menu's
				' selected rows instead of the dialog result.
				If cms.Result IsNot Nothing Then
					data = stringToArray(cms.selectedRows)
					Dim theDataArr(,) As String = Utils.stringToArray(theData)
					Dim alog As String = ""
					transStart("Change Filter Overrides")
					For i As Integer = 0 To data.GetUpperBound(0)
						Dim dv As View = TryCast(myGetElement(New ElementId(data(i, 1))), View)
						Dim filterName As String = data(i, 0)
						Dim filter As ParameterFilterElement = Nothing
						Dim ogs As OverrideGraphicSettings = Nothing
						' The filter is found on the source view by name. If names repeat, the
						' last match wins; if none match, filter and ogs stay Nothing.
						For Each filterId In dv.GetFilters
							Dim e As Element = myGetElement(filterId)
							If e.Name = filterName Then
								filter = TryCast(e, ParameterFilterElement)
								ogs = dv.GetFilterOverrides(filterId)
							End If
						Next
						' Every listed row with the same filter name is a target. The source view
						' is skipped, so its own overrides are never rewritten.
						For j As Integer = 0 To theDataArr.GetUpperBound(0)
							If theDataArr(j, 0) = filterName Then
								Dim v As View = TryCast(myGetElement(New ElementId(theDataArr(j, 1))), View)
								If v.Id.Equals(dv.Id) Then

								Else
									v.SetFilterOverrides(filter.Id, ogs)
									alog = alog & "Overrides applied for{" & v.Name & "}"
								End If

							End If
						Next
					Next
					transStop()
					advancedErrorlogbox(alog, "Override log", , "{", "}", "Message{View Name", , , , , , , "No overrides applied", , , , , False, False)
				Else
					Dim errStr As String = ""
					' Without a menu choice, each selected row's view id (column 1) is opened as
					' the active view.
					For i As Integer = 0 To data.GetUpperBound(0)
						Dim v As View = MYactiveDoc.doc.GetElement(New ElementId(data(i, 1)))
						' Templates cannot be made active, so they are reported together in one
						' message instead.
						If v.IsTemplate Then
							errStr &= "Cannot open View Template " & myWrap(v.Name) & vbCrLf
						Else
							MYactiveUIDoc.uidoc.ActiveView = v
						End If
					Next
					If Not String.IsNullOrWhiteSpace(errStr) Then MsgBox(errStr)
					Return True
				End If
			End If

		Else
			MsgBox("This project has no applied view filters.")
		End If
	End Function
End Class

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class viewportOutline
	Implements IExternalCommand

	Public Shared mdoc As Autodesk.Revit.UI.UIDocument
	Public Shared app As Autodesk.Revit.ApplicationServices.Application
	Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData
	''' <summary>
	''' Keeps the active UI document in the shared mdoc, then runs main between the license check
	''' and transStop.
	''' </summary>
	Public Overloads Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
		Dim app As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
		Dim doc As Autodesk.Revit.DB.Document = commandData.Application.ActiveUIDocument.Document
		mdoc = commandData.Application.ActiveUIDocument
		myDocInit(commandData)
		regularCheckLicense()

		main()

		transStop()
	End Function
	Sub setvar(mode As Boolean)

	End Sub
	Sub main()
		Dim v As View = setActiveView()
		Dim cropBoxActive As Boolean = False
		Dim cropBox As Element
		cropBox = Utils.getCropBox(v)
		Dim lw As String = "8"
		' With no crop box there is nothing to copy, so cropBoxActive stays False and the line
		' weight prompt below runs.
		If cropBox Is Nothing Then 		'prompt for lineweight
		Else
			If MsgBoxResult.Yes = MsgBox("Use settings of current views CropBox to override other views?", MsgBoxStyle.YesNo) Then cropBoxActive = True
		End If
		If Not cropBoxActive Then
			Dim userresult As System.Windows.Forms.DialogResult
			' Reads the stored "olLW" value as the prompt's default, and the value is written back
			' after OK, so the last weight is offered next time.
			getSetStrVar("olLW", lw, "Weight", False)
			' The 1 to 16 range matches Revit's projection line weight numbers.
			lw = Utils.getUserInput("Change Crop Line Weight", "Select line weight", lw, userresult, True, 1, 16)
			If userresult = DialogResult.OK Then
				getSetStrVar("olLW", lw, "Weight", True)
				cropBoxActive = False
			Else
				' Cancelling the prompt with no crop box to copy leaves no overrides to apply, so
				' the command stops.
				MsgBox("You must either have an active view with a visible, overridden CropBox or specify a Line Weight to use this command.")
				Return
			End If
		End If
		Dim ogs As OverrideGraphicSettings = Nothing
		If Not cropBoxActive Then
			ogs = New OverrideGraphicSettings
			' Only the projection line weight is set, so the crop boundary's other graphics keep
			' their defaults.
			ogs.SetProjectionLineWeight(lw)
		Else
			' Copies every override set on the active view's crop box, not just its weight.
			ogs = v.GetElementOverrides(cropBox.Id)
		End If
		Dim views As List(Of View) = Utils.getAllViews(, False, False, False)
		Dim vf As New List(Of View)
		For Each vr As View In views
			' Only views with a visible crop box are offered, since hidden boundaries would show
			' no change.
			If vr.CropBoxVisible Then vf.Add(vr)
		Next
		Dim theVs As List(Of View) = selectViews(vf, "Select Cropped views to update CropBox Outline")
		Dim log As String = ""
		If theVs IsNot Nothing AndAlso theVs.Count > 0 Then
			transStart("Update Outline")
			For Each vl As View In theVs
				' A view whose crop boundary element cannot be found is logged as failed, and the
				' loop goes on with the rest.
				Dim cb As Element = getCropBox(vl)
				If cb IsNot Nothing Then
					vl.SetElementOverrides(cb.Id, ogs)
					log &= "Updated crop boundary{" & vl.Name & "}"
				Else
					log &= "FAILED update. Unable to obtain crop boundary{" & vl.Name & "}"
				End If
			Next
			transStop()
			advancedErrorlogbox(log, "Override log", , "{", "}", "Result{View")
		End If
	End Sub
End Class
