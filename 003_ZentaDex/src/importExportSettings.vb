' Moves parameter data between a Revit document and spreadsheets, and dumps document-wide settings
' as text. Execute sets up the document, runs the license check, then reflects over area/volume,
' energy, duct, duct size, electrical, pipe and structural settings plus load case subcategories,
' collecting text in logstr and writing it in one log call. main drives a dialog loop: the control
' that has focus when the dialog closes picks an export of element types of a chosen class, an
' export of parameters by category, or an import from the file in outFile. Shared fields (outFile,
' tickedCats and the cb flags) carry the dialog's choices to the Shared importMulti, which reads
' tables headed by UniqueID, Category or Type, the same first columns exportTypes writes.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports System.IO
Imports System.Reflection

''' <summary>
''' Manual transaction mode means Revit opens no transaction for the command; changes depend on the
''' transStart and transStop calls made here.
''' </summary>
<TransactionAttribute(TransactionMode.Manual)>
<JournalingAttribute(JournalingMode.NoCommandData)>
Public Class importExportSettings
	Implements IExternalCommand
	Public Shared app As Application
	Public Shared commandData As ExternalCommandData
	''' <summary>
	''' Spreadsheet path shared by main and importMulti; importMulti reads it unless a non-empty
	''' passedFileName replaces it first.
	''' </summary>
	Public Shared outFile As String
	''' <summary>
	''' These flags are copied from the dialog's check boxes each time main's dialog returns OK.
	''' </summary>
	Public Shared cbType As Boolean
	Public Shared cbHost As Boolean
	Public Shared cbHostType As Boolean
	Public Shared cbRoom As Boolean
	Public Shared cbCommon As Boolean
	''' <summary>
	''' Checked category names joined by "/", e.g. "Doors/Walls"; checkedItem splits it back to
	''' restore check marks when the form is filled.
	''' </summary>
	Public Shared tickedCats As String
	''' <summary>
	''' Accumulates prop output across every call in settingsItems, with "{" between a name and its
	''' value and "}" between rows; both markers become commas and newlines only at the final write.
	''' </summary>
	Private logstr As String = ""
	''' <summary>
	''' Runs the settings dump, not the dialog; myDocInit is called before settingsItems, which
	''' reads doc in every settings getter, and the command returns Succeeded whatever the dump
	''' wrote.
	''' </summary>
	Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result _
		Implements IExternalCommand.Execute
		app = commandData.Application.Application
		myDocInit(commandData)
		timedLicenseCheck.regularCheckLicense()
		settingsItems()
		transStop(True, False, False)
		Return Result.Succeeded
	End Function

	''' <summary>
	''' Appends one block per object: a line with the type name, then one row per distinct public
	''' property, each row prefixed by "-- " per nesting level, so a top-level property X valued 1.5
	''' becomes "-- X{1.5}" and finally "-- X,1.5" on its own line.
	''' </summary>
	Private Function prop(obj As Object, Optional pref As String = "", Optional rowsplit As String = "}") As String
		logstr += pref & obj.GetType().Name & "}"
		pref = "-- " & pref
		Dim propList As PropertyInfo() = obj.GetType().GetProperties()
		' The SortedList keeps only the first PropertyInfo met for each name and makes the rows
		' come out in alphabetical order.
		Dim uniqList As New SortedList(Of String, PropertyInfo)
		For Each pi In propList
			If Not uniqList.ContainsKey(pi.Name) Then
				uniqList.Add(pi.Name, pi)
			End If
		Next
		For Each propInfo As PropertyInfo In uniqList.Values
			Dim str = propInfo.PropertyType.Name
			Dim getMethod = propInfo.GetMethod
			Dim getattrib = propInfo.Attributes
			' Properties whose getter signature text gives myContainsMultipleValues a count above
			' 1 for "Autodesk" are skipped whole, so they produce neither a row nor a row
			' separator.
			Dim cnt = myContainsMultipleValues(getMethod.ToString, "Autodesk")
			If cnt > 1 Then
				Continue For
			End If
			' ElementId values are resolved against doc and logged by element name; an id with no
			' element is logged as "Not found".
			If str.Contains("ElementId") Then
				Dim elem As Element = doc.GetElement(propInfo.GetValue(obj))
				If elem IsNot Nothing Then
					logstr += pref & propInfo.Name & "{" & elem.Name
				Else
					logstr += pref & propInfo.Name & "{Not found"
				End If
			ElseIf propInfo.GetIndexParameters.Count = 0 Then
				' Plain properties log their ToString; a Nothing value leaves the row as just the
				' name and its separator.
				logstr += pref & propInfo.Name & "{"
				If propInfo.GetValue(obj) IsNot Nothing Then
					logstr += propInfo.GetValue(obj).ToString
				End If
			Else
				' Indexed properties are probed with integer indexes from 0 upward until one
				' returns Nothing or the getter throws, which reflection surfaces as
				' TargetInvocationException.
				Dim i As Integer = 0
				Dim more As Boolean = True
				Do While more
					Try
						Dim some = propInfo.GetValue(obj, {i})
						If some IsNot Nothing Then
							i += 1
						Else
							more = False
						End If
					Catch ex As Reflection.TargetInvocationException
						more = False
					End Try
				Loop
				' The contents are then written from the object itself, chosen by its exact
				' runtime type; for a List(Of Category) this branch is reached through the list's
				' indexed Item property, so the names land on that row.
				Dim typ = obj.GetType.UnderlyingSystemType
				If typ = GetType(DuctSizeSettings) Then
					Dim dss = TryCast(obj, DuctSizeSettings)
					Dim dssi = dss.GetDuctSizeSettingIterator()
					dssi.Reset()
					' Each duct shape key gets its own row, followed by one nested block per size
					' whose rows end with "," instead of a row break.
					Do While dssi.MoveNext
						logstr += dssi.Current.Key.ToString & "}"
						Dim sizes = dssi.Current.Value.GetDuctSizeIterator()
						sizes.Reset()
						Do While sizes.MoveNext
							prop(sizes.Current, pref, ",")
						Loop
					Loop
				ElseIf typ = GetType(List(Of Double)) Then
					Dim lst = TryCast(obj, List(Of Double))
					For Each dbl As Double In lst
						logstr += dbl.ToString & ","
					Next
				ElseIf typ = GetType(List(Of Category)) Then
					Dim lst = TryCast(obj, List(Of Category))
					For Each cat In lst
						logstr += cat.Name.ToString & ","
					Next
				Else
					' Any other indexed type only records a "REQUIRED" marker followed by its
					' runtime type name, with no values.
					logstr += "}REQUIRED{" & obj.GetType.UnderlyingSystemType.ToString & "}"
				End If
			End If
			logstr += rowsplit
		Next
		' The closing "}" ends the block, which becomes an empty line in the final log.
		logstr += "}"
	End Function

	''' <summary>
	''' Dumps each settings object through prop in a fixed order; duct settings also get their
	''' pressure loss server info and specific fitting angles dumped as blocks of their own.
	''' </summary>
	Private Function settingsItems() As Boolean
		writelog("", "", True, False, False, True, False, False)
		Dim ts As AreaVolumeSettings
		ts = AreaVolumeSettings.GetAreaVolumeSettings(doc)
		prop(ts)

		Dim th As EnergyDataSettings
		th = EnergyDataSettings.GetFromDocument(doc)
		prop(th)

		Dim td As DuctSettings
		td = DuctSettings.GetDuctSettings(doc)
		prop(td)
		prop(td.GetPressLossCalculationServerInfo)
		prop(td.GetSpecificFittingAngles)

		Dim ty As DuctSizeSettings
		ty = DuctSizeSettings.GetDuctSizeSettings(doc)
		prop(ty)

		Dim tg As ElectricalSetting
		tg = ElectricalSetting.GetElectricalSettings(doc)
		prop(tg)

		Dim tp As PipeSettings
		tp = PipeSettings.GetPipeSettings(doc)
		prop(tp)

		Dim te As StructuralSettings
		te = StructuralSettings.GetStructuralSettings(doc)
		prop(te)

		' Load case subcategories are put in a List(Of Category) so prop reaches its list branch
		' and logs their names comma-separated.
		Dim tc As New List(Of Category)
		GetLoadCaseCategories(doc, tc)
		prop(tc)

		' Only here are the markers replaced, so "X{1.5}" from any block becomes "X,1.5" plus a
		' newline; all blocks go out in this single writelog call.
		writelog(logstr.Replace("{", ",").Replace("}", vbNewLine), "", False, False, False, False, False, False)
	End Function

	''' <summary>
	''' Appends, without clearing, each subcategory of OST_LoadCases to the caller's list; entries
	''' that do not cast to Category are skipped.
	''' </summary>
	Private Sub GetLoadCaseCategories(ByVal document As Document,
	  ByRef loadCaseCategories As List(Of Category))

		' Get the sub categories list
		Dim theSubCatEnumerator As IEnumerator =
		 document.Settings.Categories.Item(
		  BuiltInCategory.OST_LoadCases).SubCategories.GetEnumerator
		theSubCatEnumerator.Reset()
		While theSubCatEnumerator.MoveNext
			Dim subCat As Category =
			  TryCast(theSubCatEnumerator.Current, Category)
			If subCat IsNot Nothing Then
				loadCaseCategories.Add(subCat)
			End If
		End While

	End Sub

	''' <summary>
	''' Linear search of the given list by ElementId; the first match's name is returned, and an
	''' unmatched id gives an empty string.
	''' </summary>
	Private Function GetCategoryName(ByVal loadCaseCategoryId As ElementId,
	  ByVal loadCaseCategories As List(Of Category)) As String

		' Get the category name
		Dim theCategoryName As String = ""
		For Each cat As Category In loadCaseCategories
			If cat.Id.Equals(loadCaseCategoryId) Then
				theCategoryName = cat.Name
				Exit For
			End If
		Next
		Return theCategoryName

	End Function

	''' <summary>
	''' Exact, case-sensitive match of a category name against the "/"-separated tickedCats; with
	''' "Doors/Walls", "Walls" gives True and "walls" gives False.
	''' </summary>
	Private Function checkedItem(str As String) As Boolean
		Dim tk = tickedCats.Split("/")
		For i = 0 To tk.GetUpperBound(0)
			If str.Equals(tk(i)) Then
				Return True
			End If
		Next
		Return False
	End Function
	''' <summary>
	''' Dialog loop that reopens the form after each action until it closes with anything but OK or
	''' with focus off the three action buttons; Continue Do on a failed check returns to the dialog
	''' without acting.
	''' </summary>
	Public Sub main()
		' Opens the ImportExport transaction before the form is built; the import branch starts
		' its own ZentaDex transaction inside the loop.
		transStart("ImportExport", False)
		Dim frm As New ImportExportAnythingForm
		' The form has loaded its saved categories into ImportExportAnything's tickedCats.
		tickedCats = ImportExportAnything.tickedCats
		' An empty path box is filled with the default save folder followed by excelFileName's
		' result for "importAnything".
		If frm.tbFile.Text = "" Then
			frm.tbFile.Text = Command.arSaveTo & excelFileName("importAnything")
		End If
		outFile = frm.tbFile.Text
		' The types combo lists class names of element types that have no category; exportTypes
		' later resolves the chosen name back to a class through getmyType.
		For Each t In getAllTypesofNoCategory()
			frm.comboTypes.Items.Add(t.Name)
		Next
		Dim ts = allCatsBindable(True, 0, False)
		' Each bindable category is added checked when its name is in the saved tickedCats.
		For Each c As Category In ts
			If checkedItem(c.Name) Then
				frm.comboCat.Items.Add(c.Name, True)
			Else
				frm.comboCat.Items.Add(c.Name, False)
			End If
		Next
		' Every action button closes the dialog with OK, so the branch below is chosen by which
		' control held focus when the form closed.
		Do While System.Windows.Forms.DialogResult.OK = frm.ShowDialog
			cbType = frm.cbType.Checked
			cbHost = frm.cbHost.Checked
			cbHostType = frm.cbHostType.Checked
			cbRoom = frm.cbRoom.Checked
			cbCommon = frm.cbCommon.Checked
			outFile = frm.tbFile.Text
			' tickedCats is rebuilt from the checked list on each pass: "Doors/" then
			' "Doors/Walls/", trimmed to "Doors/Walls".
			tickedCats = ""
			For Each catName In frm.comboCat.CheckedItems
				tickedCats += catName & "/"
			Next
			tickedCats = tickedCats.trimEnd("/")

			' Exports the element types of the class named in the types combo as one table, with a
			' fresh header row wherever a type's parameter set changes.
			If frm.ActiveControl.Equals(frm.cmdExportType) Then
				Dim resultExport As String(,) = CType(exportTypes(frm.comboTypes.Text, frm.cbWriteOnly.Checked, frm.cbNames.Checked), String(,))
				ExcelWrite(outFile, resultExport, Nothing, False, True, True, Nothing, True, False, True, Nothing, False, False, ":")
			ElseIf frm.ActiveControl.Equals(frm.cmdExport) Then
				Dim parList As String() = Nothing
				Dim ct As New List(Of Category)
				' With more than one category and neither common-only nor per-category headers,
				' only a Yes answer goes on; No or Cancel reopens the dialog.
				If frm.comboCat.CheckedItems.Count > 1 And frm.cbCommon.Checked = False And frm.cbHeaders.Checked = False Then
					If MsgBox("You have multiple categories selected and neither 'Common Pars Only' or 'Separate Category Headers' checked." &
							  vbNewLine & "Are you sure you want to continue.", vbYesNoCancel) <> MsgBoxResult.Yes Then
						Continue Do
					End If
				End If
				' getCat resolves each checked name to a Category; with separate headers each
				' category gets its own parameter list and is written to outFile inside this loop.
				For Each catName As String In frm.comboCat.CheckedItems
					Dim bic As BuiltInCategory = BuiltInCategory.INVALID
					Dim cat = getCat(catName, "", Nothing, bic)
					ct.Add(cat)
					If frm.cbHeaders.Checked Then
						Dim cList As New List(Of Category) From {
							cat
						}
						Dim iList As IList(Of Category) = cList
						parList = ImportExportAnything.getCatPars(iList, frm.cbCommon.Checked, frm.cbWriteOnly.Checked, frm.rbIns.Checked, frm.cbNames.Checked, False, Nothing)
						Dim resultExport As String(,)
						If frm.rbIns.Checked Then
							resultExport = CType(ImportExportAnything.tableParVals(cList, frm.cbWriteOnly.Checked, frm.rbIns.Checked, frm.cbNames.Checked,
											   parList, False, Nothing, False, False, ":", True, Nothing, False, Nothing, Nothing, False, False, False, False),
											   String(,))
						Else
							resultExport = CType(ImportExportAnything.tableParVals(cList, frm.cbWriteOnly.Checked, frm.rbIns.Checked, frm.cbNames.Checked,
											   parList, False, Nothing, False, False, ":", True, Nothing, False, Nothing, Nothing, False, False, False, False),
											   String(,))
						End If
						ExcelWrite(outFile, resultExport, parList, False, True, True, Nothing, True, False, True, Nothing, False, False, ":")
					End If
				Next
				' Without separate headers, one parameter list is built over all checked
				' categories and a single table is written.
				If Not frm.cbHeaders.Checked Then
					If ct.Count > 0 Then
						parList = ImportExportAnything.getCatPars(ct, frm.cbCommon.Checked, frm.cbWriteOnly.Checked, frm.rbIns.Checked, frm.cbNames.Checked, False, Nothing)
					Else
						MsgBox("Must select at least one category.")
						Continue Do
					End If
					' getCatPars gives Nothing when no parameters match, which the message ties to
					' a category having no items.
					If parList Is Nothing Then
						MsgBox("Unable to find parameters matching your criteria." & vbNewLine &
						   "Check that there is a least 1 item of each selected category.")
						Continue Do
					End If
					Dim resultExport As String(,)
					If frm.rbIns.Checked Then
						resultExport = CType(ImportExportAnything.tableParVals(ct, frm.cbWriteOnly.Checked, frm.rbIns.Checked, frm.cbNames.Checked,
											   parList, False, Nothing, False, False, ":", True, Nothing, False, Nothing, Nothing, False, False, False, False),
											   String(,))
					Else
						resultExport = CType(ImportExportAnything.tableParVals(ct, frm.cbWriteOnly.Checked, frm.rbIns.Checked, frm.cbNames.Checked,
											   parList, False, Nothing, False, False, ":", True, Nothing, False, Nothing, Nothing, False, False, False, False),
											   String(,))
					End If
					ExcelWrite(outFile, resultExport, parList, False, True, True, Nothing, True, False, True, Nothing, False, False, ":")
				End If
			ElseIf frm.ActiveControl.Equals(frm.cmdImport) Then
				' The file is checked before the import transaction is opened, so a missing path
				' reopens the dialog with no transaction started.
				If Not File.Exists(outFile) Then
					MsgBox(wrap(outFile, False, False, ",") & " does not exist. Please rectify.")
					Continue Do
				End If
				' All import writes happen inside the ZentaDex transaction opened here.
				transStart("ZentaDex", False)
				' cbNull decides whether empty cells are written too; header checking stays on and
				' no rows are ignored.
				importMulti(frm.cbNull.Checked, False, Nothing, "")
				transStop(False, False, False)
			Else
				' Any other focused control ends the loop.
				Exit Do
			End If
		Loop
	End Sub
	''' <summary>
	''' Asks tableParVals, with its sixth argument True and no parameter list, for each category's
	''' names as a String() and folds them through commonStringVals; the third argument is True for
	''' the first category and for every category when common is off, False for later ones when it
	''' is on. An empty category list gives Nothing.
	''' </summary>
	Public Shared Function getCatPars(categoryList As IList(Of Category), Optional common As Boolean = True,
									  Optional cbWriteOnly As Boolean = False, Optional rbIns As Boolean = True,
									  Optional cbNames As Boolean = False) As String()
		If categoryList.Count > 0 Then
			Dim f As Boolean = True
			Dim commonPars As String() = Nothing
			For Each c As Category In categoryList
				Dim cList As New List(Of Category) From {
					c
				}
				Dim parList = CType(ImportExportAnything.tableParVals(cList, cbWriteOnly, rbIns, cbNames,
										   Nothing, True, Nothing, False, False, ":", common,
										   Nothing, False, Nothing, Nothing, False, False, False, False), String())
				If f = False And common Then
					commonPars = commonStringVals(parList, commonPars, False, False, 0)
				Else
					commonPars = commonStringVals(parList, commonPars, True, False, 0)
				End If
				f = False
			Next
			Return commonPars
		End If
		Return Nothing
	End Function
	''' <summary>
	''' Finds an element type by exact, case-sensitive name within the class named by tType, only
	''' for the seven classes listed; any other class, a blank tType or no match gives Nothing.
	''' </summary>
	Private Function getmyType(tType As String, tName As String) As ElementType
		If tType Is Nothing Or tType = "" Then
			Return Nothing
		End If
		Dim eleTypes = New FilteredElementCollector(doc)
		Dim types = eleTypes.OfClass(getmyType(tType)).ToElements

		If getmyType(tType).Equals(GetType(DimensionType)) Then
			Dim myTypes = New List(Of DimensionType)
			For Each t As DimensionType In types
				If t.Name = tName Then
					Return t
				End If
			Next
		ElseIf getmyType(tType).Equals(GetType(LineAndTextAttrSymbol)) Then
			Dim myTypes = New List(Of LineAndTextAttrSymbol)
			For Each t As LineAndTextAttrSymbol In types
				If t.Name = tName Then
					Return t
				End If
			Next
		ElseIf getmyType(tType).Equals(GetType(TextElementType)) Then
			Dim myTypes = New List(Of TextElementType)
			For Each t As TextElementType In types
				If t.Name = tName Then
					Return t
				End If
			Next
		ElseIf getmyType(tType).Equals(GetType(TextNoteType)) Then
			Dim myTypes = New List(Of TextNoteType)
			For Each t As TextNoteType In types
				If t.Name = tName Then
					Return t
				End If
			Next
		ElseIf getmyType(tType).Equals(GetType(ElementType)) Then
			Dim myTypes = New List(Of ElementType)
			For Each t As ElementType In types
				If t.Name = tName Then
					Return t
				End If
			Next
		ElseIf getmyType(tType).Equals(GetType(MEPBuildingConstruction)) Then
			Dim myTypes = New List(Of MEPBuildingConstruction)
			For Each t As MEPBuildingConstruction In types
				If t.Name = tName Then
					Return t
				End If
			Next
		ElseIf getmyType(tType).Equals(GetType(StructuralConnectionType)) Then
			Dim myTypes = New List(Of StructuralConnectionType)
			For Each t As StructuralConnectionType In types
				If t.Name = tName Then
					Return t
				End If
			Next
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Returns a String(,) as Object with header and value rows for all element types of the named
	''' class, or only the header names when parsOnly is set and no pars were passed; a blank name,
	''' no types or an abort gives Nothing.
	''' </summary>
	Private Function exportTypes(typename As String, Optional writeableonly As Boolean = False, Optional useNames As Boolean = False,
		  Optional parsOnly As Boolean = False, Optional pars As String() = Nothing)
		If typename Is Nothing Or typename = "" Then
			Return Nothing
		End If
		Dim eleTypes = New FilteredElementCollector(doc)
		Dim types As List(Of Element) = eleTypes.OfClass(getmyType(typename)).ToElements

		' For the seven listed classes the types are reordered before export with CompareStrings:
		' dimension types by style, the three text and line classes by name, the rest by runtime
		' class name; other classes keep collector order.
		If getmyType(typename).Equals(GetType(DimensionType)) Then
			Dim myTypes = New List(Of DimensionType)
			For Each t As DimensionType In types
				myTypes.Add(t)
			Next
			Dim sorted As IEnumerable(Of DimensionType) = myTypes.OrderBy(Function(a As DimensionType) a.StyleType.ToString(), New CompareStrings)
			types.Clear()
			For Each t As Element In sorted
				types.Add(t)
			Next
		ElseIf getmyType(typename).Equals(GetType(LineAndTextAttrSymbol)) Then
			Dim myTypes = New List(Of LineAndTextAttrSymbol)
			For Each t As LineAndTextAttrSymbol In types
				myTypes.Add(t)
			Next
			Dim sorted As IEnumerable(Of LineAndTextAttrSymbol) = myTypes.OrderBy(Function(a As LineAndTextAttrSymbol) a.Name.ToString(), New CompareStrings)
			types.Clear()
			For Each t As Element In sorted
				types.Add(t)
			Next
		ElseIf getmyType(typename).Equals(GetType(TextElementType)) Then
			Dim myTypes = New List(Of TextElementType)
			For Each t As TextElementType In types
				myTypes.Add(t)
			Next
			Dim sorted As IEnumerable(Of TextElementType) = myTypes.OrderBy(Function(a As TextElementType) a.Name.ToString(), New CompareStrings)
			types.Clear()
			For Each t As Element In sorted
				types.Add(t)
			Next
		ElseIf getmyType(typename).Equals(GetType(TextNoteType)) Then
			Dim myTypes = New List(Of TextNoteType)
			For Each t As TextNoteType In types
				myTypes.Add(t)
			Next
			Dim sorted As IEnumerable(Of TextNoteType) = myTypes.OrderBy(Function(a As TextNoteType) a.Name.ToString(), New CompareStrings)
			types.Clear()
			For Each t As Element In sorted
				types.Add(t)
			Next
		ElseIf getmyType(typename).Equals(GetType(ElementType)) Then
			Dim myTypes = New List(Of ElementType)
			For Each t As ElementType In types
				myTypes.Add(t)
			Next
			Dim sorted As IEnumerable(Of ElementType) = myTypes.OrderBy(Function(a As ElementType) a.GetType.Name.ToString(), New CompareStrings)
			types.Clear()
			For Each t As Element In sorted
				types.Add(t)
			Next
		ElseIf getmyType(typename).Equals(GetType(MEPBuildingConstruction)) Then
			Dim myTypes = New List(Of MEPBuildingConstruction)
			For Each t As MEPBuildingConstruction In types
				myTypes.Add(t)
			Next
			Dim sorted As IEnumerable(Of MEPBuildingConstruction) = myTypes.OrderBy(Function(a As MEPBuildingConstruction) a.GetType.Name.ToString(), New CompareStrings)
			types.Clear()
			For Each t As Element In sorted
				types.Add(t)
			Next
		ElseIf getmyType(typename).Equals(GetType(StructuralConnectionType)) Then
			Dim myTypes = New List(Of StructuralConnectionType)
			For Each t As StructuralConnectionType In types
				myTypes.Add(t)
			Next
			Dim sorted As IEnumerable(Of StructuralConnectionType) = myTypes.OrderBy(Function(a As StructuralConnectionType) a.GetType.Name.ToString(), New CompareStrings)
			types.Clear()
			For Each t As Element In sorted
				types.Add(t)
			Next
		End If
		If types.Count = 0 Then
			writelog("No items found for " & typename, "", False, False, False, False, False, False)
			Return Nothing
		End If
		If pars Is Nothing Then
			' The first type's parameters give the starting header, quotes stripped and
			' identifying columns put in front; "UniqueID" or "Type" then leads each header row,
			' which is what importMulti checks to choose its mode.
			Dim hdr = CStr(ListPars(types(0).Parameters, "", False, True, writeableonly, Nothing, ",", False, vbNewLine, False, Nothing, False).replace(""""c, ""))
			If useNames Then
				hdr = "Type,Name," & hdr
			Else
				hdr = "UniqueID,Type,Name," & hdr
			End If
			pars = hdr.Replace("""", "").Split(",")
			If parsOnly Then
				Return pars
			End If
		End If
		' Rows are sized for the worst case of a header row before every value row: n types give
		' upper bound 2n, so 3 types give rows 0 to 6, one to spare.
		Dim result(types.Count * 2, pars.GetUpperBound(0)) As String
		' initialize to empty strings to avoid empty rows having Null strings
		For i = 0 To result.GetUpperBound(0)
			For j = 0 To result.GetUpperBound(1)
				result(i, j) = ""
			Next
		Next
		Dim i2 As Integer = 0
		Dim n As Integer = 0
		Dim ty As String = ""
		Dim typeOld As String = ""
		Dim bar = Utils.progressBar(types.Count, "Exporting Type Parameters", True)
		Dim typeHdr As String = ""
		For Each ty2 As Element In types
			bar.label.Text = ty2.Name.ToString
			bar.pBar.PerformStep()
			' Each type's header is rebuilt from its own parameters, and family symbols get an
			' extra Family column after Name.
			typeHdr = CStr(ListPars(ty2.Parameters, "", False, True, writeableonly, Nothing, ",", False, vbNewLine, False, Nothing, False).Replace(""""c, ""))
			Dim hdr As String = ""
			If ty2.GetType.Name = "FamilySymbol" Then
				hdr = "Family,"
			End If
			If useNames Then
				ty = "Type,Name," & hdr & typeHdr
			Else
				ty = "UniqueID,Type,Name," & hdr & typeHdr
			End If
			' A header row is emitted only when the column set differs from the previous type's,
			' so consecutive types with identical parameters share one header.
			If ty <> typeOld Then
				pars = ty.Split(",")
				' ReDim Preserve can widen the columns because the column index is the array's
				' last dimension, the only one Preserve may change; earlier rows keep their cells.
				If pars.GetUpperBound(0) > result.GetUpperBound(1) Then
					ReDim Preserve result(result.GetUpperBound(0), pars.GetUpperBound(0))
				End If
				For i = 0 To pars.GetUpperBound(0)
					result(n, i) = pars(i)
				Next
				n += 1
				typeOld = ty
			End If
			For i = 0 To pars.GetUpperBound(0)
				' Each cell is filled by getSetParVal for its column name, with "NotSet" passed as
				' the value argument.
				result(n, i) = getSetParVal(ty2, pars(i), "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
			Next
			i2 += 1
			n += 1
			' Below authorisation level 3 the export stops after five types: i2 is 5 after the
			' fifth and 5 > 4 exits.
			If Command.authlevel < 3 And i2 > 4 Then
				Exit For
			End If
			' DoEvents lets pending UI events run, which is how Abort can change mid-loop; Abort
			' is reset before returning Nothing so the next run starts clear.
			System.Windows.Forms.Application.DoEvents()
			If Abort = True Then
				bar.Dispose()
				writelog("Aborted exporting of type parameters", "", False, False, False, False, False, False)
				Abort = False
				Return Nothing
			End If
		Next
		bar.Dispose()
		Return result
	End Function
	''' <summary>
	''' Lists instance values that come from the family instance itself rather than a parameter;
	''' each listed name answers False.
	''' </summary>
	Private Function chkvalisWritable(fi As FamilyInstance, str As String) As Boolean
		Try
			Select Case str
				Case "Family"
					Return False
				Case "Design Option", "DesignOption"
					Return False
				Case "FromRoom"
					Return False
				Case "ToRoom"
					Return False
				Case "Room"
					Return False
				Case "RoomNumber"
					Return False
				Case "FacingFlipped"
					Return False
				Case "HandFlipped"
					Return False
				Case "Mirrored"
					Return False
				Case "Level"
					Return False
			End Select
		Catch ex As Exception
			Return ""
		End Try
	End Function
	''' <summary>
	''' Returns the text of an instance pseudo-field by name; yesNo, when given, maps False to
	''' yesNo(0) and True to yesNo(1), so {"No","Yes"} turns a mirrored instance into "Yes".
	''' </summary>
	Public Shared Function getval(fi As FamilyInstance, str As String, Optional iswriteOnly As Boolean = False,
								  Optional yesNo As String() = Nothing) As String
		' Failures, such as an instance with no design option, are caught and returned as an empty
		' string; names not listed fall through the Select and return Nothing.
		Try
			Select Case str
				Case "Family"
					Return fi.Symbol.Family.Name
				Case "Category"
					Return fi.Category.Name
				Case "Design Option", "DesignOption"
					Return fi.DesignOption.Name.ToString
				Case "FromRoom"
					Return fi.myGetRoom(roomType.FromRoom, False, True).Name
				Case "ToRoom"
					Return fi.myGetRoom(roomType.ToRoom, False, True).Name
				Case "Room"
					Return fi.myGetRoom(roomType.Room, False, True).Name
				Case "RoomNumber"
					' The room is cast to SpatialElement to reach its Number.
					Return CType(fi.myGetRoom(roomType.Room, False, True), SpatialElement).Number
				Case "FacingFlipped"
					If yesNo IsNot Nothing Then
						If fi.FacingFlipped Then
							Return yesNo(1)
						Else
							Return yesNo(0)
						End If
					Else
						Return fi.FacingFlipped.ToString
					End If
				Case "HandFlipped"
					If yesNo IsNot Nothing Then
						If fi.HandFlipped Then
							Return yesNo(1)
						Else
							Return yesNo(0)
						End If
					Else
						Return fi.HandFlipped.ToString
					End If
				Case "Mirrored"
					If yesNo IsNot Nothing Then
						If fi.Mirrored Then
							Return yesNo(1)
						Else
							Return yesNo(0)
						End If
					Else
						Return fi.Mirrored.ToString
					End If
				Case "Level"
					Return fi.LevelId.myGetElement(Nothing).Name.ToString
				' Point-located instances give their point as text; curve-located ones give
				' Nothing here and are covered by Axis.
				Case "Location"
					Dim LocPt = TryCast(fi.Location, LocationPoint)
					If LocPt Is Nothing Then
						Return Nothing
					Else
						Return strXYZfull(LocPt.Point, False, False, ",")
					End If
				Case "Rotation"
					Dim LocPt = TryCast(fi.Location, LocationPoint)
					If LocPt Is Nothing Then
						Return Nothing
					Else
						' LocationPoint.Rotation is in radians and is converted to the project's
						' angle units.
						Return unitsNativetoProj(LocPt.Rotation.ToString, SpecTypeId.Angle, True, True, Nothing)
					End If
				Case "Axis"
					Dim LocCurve = TryCast(fi.Location, LocationCurve)
					If LocCurve IsNot Nothing Then
						' The axis is written as start point, a colon, then end point.
						Return strXYZfull(LocCurve.Curve.GetEndPoint(0), False, False, ",") & ":" & strXYZfull(LocCurve.Curve.GetEndPoint(1), False, False, ",")
					End If
			End Select
		Catch ex As Exception
			Return ""
		End Try
	End Function
	''' <summary>
	''' Symbol counterpart with fewer fields; unlisted names and failures both give an empty string.
	''' </summary>
	Public Shared Function getval(fi As FamilySymbol, str As String, Optional iswriteOnly As Boolean = False,
								  Optional yesNo As String() = Nothing) As String
		Try
			Select Case str
				Case "Family"
					Return fi.Family.Name
				Case "Design Option", "DesignOption"
					Return fi.DesignOption.Name.ToString
				Case "Category"
					Return fi.Category.Name
				Case "Location"
					Return fi.Location.ToString
				Case Else
					Return ""
			End Select
		Catch ex As Exception
			Return ""
		End Try
	End Function
	''' <summary>
	''' Writes sheet values back row by row, in the mode set by the first cell of the current header
	''' row: UniqueID addresses elements, Category addresses family or element types, Type addresses
	''' element types by class and name. It needs an open transaction, as main arranges, and shows
	''' collected errors only when it finishes without an abort.
	''' </summary>
	Public Shared Function importMulti(applyNull As Boolean, Optional ignoreFileCheck As Boolean = False, Optional ignoreVals As String() = Nothing,
									   Optional passedFileName As String = "") As Boolean
		' A passed name replaces the shared outFile, so later calls without one read this file
		' too.
		If passedFileName <> "" Then
			outFile = passedFileName
		End If
		Dim rr As String(,) = ExcelRead(outFile, 0, 0, False, -1, "", False, False, False, False, "Select Sheet")
		Dim headerRowNo As Integer = 0
		Dim cnt As Integer = 0
		If Not ignoreFileCheck Then
			' Without ignoreFileCheck the sheet must start with a recognised header in its first
			' cell; with it, the first row whose first cell contains "uniqueid" in any case
			' becomes the header, or row 0 if none does.
			If rr(headerRowNo, 0) <> "UniqueID" And rr(headerRowNo, 0) <> "Category" And rr(headerRowNo, 0) <> "Type" Then
				MsgBox("First field must be UniqueID, Category, or Type")
				Return False
			End If
		Else
			For i = 0 To rr.GetUpperBound(0)
				If rr(i, 0).ToLower.contains("uniqueid") Then
					headerRowNo = i
					Exit For
				End If
			Next
		End If
		Dim bar = Utils.progressBar(rr.GetUpperBound(0), "Updating parameters from Excel", True)
		Dim errors As String = ""
		For i2 = headerRowNo + 1 To rr.GetUpperBound(0)
			bar.pBar.PerformStep()
			bar.label.Text = "Processing item " & (i2 - headerRowNo - 1).ToString & " of " & rr.GetUpperBound(0) - headerRowNo - 1
			System.Windows.Forms.Application.DoEvents()
			If ignoreVals IsNot Nothing Then
				For j = 0 To ignoreVals.GetUpperBound(0)
					' Ignore values are matched as substrings of the lowercased first cell, so
					' only lowercase entries can match; a hit jumps to skip, which still runs the
					' abort check.
					If rr(i2, 0).ToLower.Contains(ignoreVals(j)) Then
						GoTo skip
					End If
				Next
			End If
			' authCounter decides from the row index whether to go on; a False ends the whole
			' import, not just the row.
			If Not authCounter(3, 10, i2) Then
				Exit For
			End If

			' A header keyword in column 0 starts a new table: its row becomes the header for the
			' rows below and is counted in cnt, so stacked tables such as exportTypes output
			' import in one pass.
			If rr(i2, 0) = "UniqueID" Or rr(i2, 0) = "Category" Or rr(i2, 0) = "Type" Then
				headerRowNo = i2
				cnt += 1
				Continue For
			ElseIf rr(headerRowNo, 0) = "UniqueID" Then
				If rr(i2, 0) Is Nothing Or rr(i2, 0) = "" Then
					Continue For
				End If
				' GetElement with a string looks the element up by its UniqueId.
				Dim fi = doc.GetElement(rr(i2, 0))
				If fi Is Nothing Then
					writelog("Item of UniqueID " & rr(i2, 0) & ":" & rr(i2, 1) & " not found.", "", False, False, False, False, False, False)
					Continue For
				End If
				' The element's own workset is checked once; checks on related elements run at
				' most once per row through the done flags, so each blocked target adds one error
				' line per row.
				Dim allowedit = getWSIsEditable(fi.WorksetId, Nothing)
				Dim allowedittypes As Boolean = True
				Dim allowedithost As Boolean = True
				Dim allowedittypehost As Boolean = True
				Dim allowEditRoom As Boolean = True
				Dim typeedun As Boolean = False
				Dim hostedun As Boolean = False
				Dim hosttypedun As Boolean = False
				Dim roomedun As Boolean = False
				For j = 1 To rr.GetUpperBound(1)
					Dim parHead = rr(headerRowNo, j)
					' A "name" header, in any case, renames the element when its workset is
					' editable; a rejected name is ignored.
					If parHead.ToLower.Equals("name") And allowedit Then
						Try
							fi.Name = rr(i2, j)
						Catch ex As Exception
						End Try
					ElseIf applyNull Or rr(i2, j) <> "" Then
						' A header such as "Type:Mark" splits at its first colon: IndexOf gives 4,
						' so namePre is "Type" and theParam is the right 9 − 4 − 1 = 4 characters,
						' "Mark"; the prefix sends the value to the type, host type, host or room.
						If parHead.Contains(":") Then
							Dim theParam = Right(parHead, parHead.Length - parHead.IndexOf(":") - 1)
							Dim namePre = Left(parHead, parHead.IndexOf(":"))
							' Prefixed headers apply only to family instances; on other elements
							' they are passed over.
							If fi.GetType.Name.Equals("FamilyInstance") Then
								Dim fi2 = TryCast(fi, FamilyInstance)
								Select Case namePre.ToLower
									Case "type"
										If Not typeedun Then
											typeedun = True
											allowedittypes = getWSIsEditable(fi2.Symbol.WorksetId, Nothing)
											If Not allowedittypes Then
												errors &= "Type Item " & fi2.Symbol.Name & " is currently not editable. Owner is " &
														   getWSOwnerbyId(fi2.Symbol.WorksetId, Nothing) & vbNewLine
											End If
										End If
										If allowedittypes Then
											getSetParVal(fi2.Symbol, theParam, rr(i2, j), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
										End If
									Case "hosttype"
										' Host and host type targets are skipped when the instance
										' has no host.
										If fi2.Host IsNot Nothing Then
											If Not hosttypedun Then
												hosttypedun = True
												allowedittypehost = getWSIsEditable(doc.GetElement(fi2.Host.GetTypeId).WorksetId, Nothing)
												If Not allowedittypehost Then
													errors &= "Host Type Item " & doc.GetElement(fi2.Host.GetTypeId).Name & " is currently not editable. Owner is " &
														   getWSOwnerbyId(doc.GetElement(fi2.Host.GetTypeId).WorksetId, Nothing) & vbNewLine
												End If
											End If
											If allowedittypehost Then
												Dim typ = doc.GetElement(fi2.Host.GetTypeId)
												getSetParVal(typ, theParam, rr(i2, j), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
											End If
										End If
									Case "host"
										If fi2.Host IsNot Nothing Then
											If Not hostedun Then
												hostedun = True
												allowedithost = getWSIsEditable(fi2.Host.WorksetId, Nothing)
												If Not allowedithost Then
													errors &= "Host Item " & fi2.Host.Name & " is currently not editable. Owner is " &
														   getWSOwnerbyId(fi2.Host.WorksetId, Nothing) & vbNewLine
												End If
											End If
											If allowedithost Then
												getSetParVal(fi2.Host, theParam, rr(i2, j), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
											End If
										End If
									Case "room"
										Dim r = CType(fi2.myGetRoom(roomType.Room, False, True), Room)
										If r IsNot Nothing Then
											If Not roomedun Then
												roomedun = True
												allowEditRoom = getWSIsEditable(CType(r, Element).WorksetId, Nothing)
												If Not allowEditRoom Then
													errors &= "Room " & r.Name & " is currently not editable. Owner is " &
														   getWSOwnerbyId(CType(r, Element).WorksetId, Nothing) & vbNewLine
												End If
											End If
											If allowEditRoom Then
												getSetParVal(r, theParam, rr(i2, j), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
											End If
										End If
								End Select
							End If
						ElseIf allowedit Then
							' Unprefixed headers write straight to the element, only when its own
							' workset is editable.
							getSetParVal(fi, parHead, rr(i2, j), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
						End If
					End If
				Next
			ElseIf rr(headerRowNo, 0) = "Category" Then
				If rr(i2, 0) Is Nothing Or rr(i2, 0) = "" Then
					Continue For
				End If
				Dim FamilyName = rr(i2, 0)
				Dim FamilyType = rr(i2, 1)
				Dim FamilyCategory = rr(i2, 2)
				Dim fi As ElementType
				' Column 1 headed "Family" means a family type lookup by the type and category
				' cells; otherwise the column 2 cell is taken as an element type name of any
				' class.
				If rr(headerRowNo, 1) = "Family" Then
					fi = getFamilybyNameandType(FamilyType, FamilyCategory, False, True)
				Else
					fi = getElementTypebyName(FamilyCategory, "NA")
				End If

				' A type that is not found or not editable is reported and its row skipped.
				If fi Is Nothing Then
					errors &= "Unable to find item " & FamilyName & "," & FamilyType & ":" & FamilyCategory & vbNewLine
					Continue For
				Else
					If Not getWSIsEditable(fi.WorksetId, Nothing) Then
						errors &= "Item " & FamilyType & " is currently not editable. Owner is " &
												   getWSOwnerbyId(fi.WorksetId, Nothing) & vbNewLine
						Continue For
					End If
				End If

				' Values are written from column 2 onward, empty cells only when applyNull is set.
				For j = 2 To rr.GetUpperBound(1)
					Dim parHead = rr(headerRowNo, j)
					If applyNull Or rr(i2, j) <> "" Then
						getSetParVal(fi, parHead, rr(i2, j), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
					End If
				Next
			ElseIf rr(headerRowNo, 0) = "Type" Then
				If rr(i2, 0) Is Nothing Or rr(i2, 0) = "" Then
					Continue For
				End If
				Dim FamilyName = rr(i2, 0)
				Dim FamilyType = rr(i2, 1)
				' In Type mode column 0 must equal the element type's runtime class name exactly,
				' or be "NA", and column 1 its name, matched case-insensitively.
				Dim ft = getElementTypebyName(FamilyType, FamilyName)
				If ft Is Nothing Then
					errors &= "Unable to find item ," & FamilyName & ":" & FamilyType & vbNewLine
					Continue For
				Else
					getWSIsEditable(ft.WorksetId, Nothing)
				End If
				If Not getWSIsEditable(ft.WorksetId, Nothing) Then
					errors &= "Item " & FamilyType & " is currently not editable. Owner is " &
													   getWSOwnerbyId(ft.WorksetId, Nothing) & vbNewLine
					Continue For
				End If

				For j = 2 To rr.GetUpperBound(1)
					Dim parHead = rr(headerRowNo, j)
					If applyNull Or rr(i2, j) <> "" Then
						getSetParVal(ft, parHead, rr(i2, j), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
					End If
				Next
			End If
skip:
			' An abort returns False at once, leaving the collected errors unshown.
			If Abort = True Then
				bar.Dispose()
				writelog("Aborted importMulti", "", False, False, False, False, False, False)
				Return False
			End If
		Next
		bar.Dispose()
		errorLog(errors, "ZentaDex Information", True, False, 0, Nothing, Nothing)
		' The count is the last row index minus inner header rows: 11 rows with one inner header
		' give 10 − 1 = 9, including rows skipped or not found.
		MsgBox("Imported new data for " & (rr.GetUpperBound(0) - cnt).ToString & " items.")
		Return True
	End Function
	''' <summary>
	''' Resolves a class name to a runtime Type by scanning the document's element types for the
	''' first whose class name matches exactly; a class with no element type in the document gives
	''' Nothing.
	''' </summary>
	Private Function getmyType(typeName As String) As Type
		Dim collElemTypes As List(Of Element) = New FilteredElementCollector(doc).WhereElementIsElementType.ToElements
		Dim opts = New List(Of Type)
		If collElemTypes.Count = 0 Then Return Nothing
		For Each curElem As Element In collElemTypes
			Dim typ = curElem.GetType
			If typ.Name.Equals(typeName) Then
				Return typ
			End If
		Next
		Return Nothing
	End Function
	''' <summary>
	''' Finds a family symbol by type name and then family name, both compared case-insensitively,
	''' returning the first match in collector order.
	''' </summary>
	Private Function getFamilyType(fName As String, fType As String, Optional fCat As String = "") As FamilySymbol
		Dim collElemTypes As List(Of Element) = New FilteredElementCollector(doc).WhereElementIsElementType.ToElements
		If collElemTypes.Count = 0 Then
			Return Nothing
		End If
		For Each curElem In collElemTypes
			If curElem.Name.ToLower.Equals(fType.ToLower) Then
				Dim fType2 As FamilySymbol = curElem
				If fType2.Family.Name.ToLower.Equals(fName.ToLower) Then
					Return fType2
				End If
			End If
		Next
		Return Nothing
	End Function
	''' <summary>
	''' Returns the first element type in collector order whose name matches typeName with quotes
	''' stripped, case-insensitively, and whose runtime class name equals eleType exactly; "NA"
	''' accepts any class.
	''' </summary>
	Public Shared Function getElementTypebyName(typeName As String, Optional eleType As String = "NA") As ElementType
		Dim collElemTypes As List(Of Element) = New FilteredElementCollector(doc).WhereElementIsElementType.ToElements
		If collElemTypes.Count = 0 Then
			Return Nothing
		End If
		For Each curElem In collElemTypes
			If curElem.Name.ToLower.Equals(stripQuote(typeName).ToLower) _
			  AndAlso (curElem.GetType.Name = eleType _
			  Or eleType = "NA") Then
				Return curElem
			End If
		Next
		Return Nothing
	End Function
	''' <summary>
	''' Lists each runtime class of element type that has no category once, sorted by name with
	''' CompareStrings; a document with no element types gives Nothing rather than an empty list.
	''' </summary>
	Public Shared Function getAllTypesofNoCategory() As IEnumerable(Of Type)
		Dim collElemTypes As List(Of Element) = New FilteredElementCollector(doc).WhereElementIsElementType.ToElements
		Dim typeList As IList(Of Type) = New List(Of Type)
		If collElemTypes.Count = 0 Then
			Return Nothing
		End If
		For Each curElem In collElemTypes
			Dim typ = curElem.GetType
			If Not typeList.Contains(typ) And curElem.Category Is Nothing Then
				typeList.Add(typ)
			End If
		Next
		Return typeList.OrderBy(Function(a) a.Name, New CompareStrings)
	End Function
End Class
