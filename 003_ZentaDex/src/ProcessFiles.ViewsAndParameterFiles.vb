' Builds material listings as comma-separated text, prepares the preview view of a Revit document
' and loads and adds family and shared parameters. setCreate3dView falls back to setCreate2dView
' whenever a 3D preview can't be made, and both hide the same kinds of categories before pointing
' the document preview at the chosen view. LoadAllFamilyParametersFromFile fills m_familyParams,
' which AddFamilyParametersFromFile later consumes through m_manager; AddAllParameters runs the
' family step before the shared one. Problems are appended to errlogString rather than thrown.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.Architecture

Partial Public Class ProcessFiles
	Implements IExternalCommand

	''' <summary>
	''' Report type 0 gives one quoted name per line, 1 adds Mark, Description, Manufacturer, Model
	''' and element id, and 2 or more uses the exportMaterials table with a header row; every data
	''' line starts with prefix and the lines go through sortList.
	''' </summary>
	Private Function listMats(ByVal localDoc As Document, Optional reporttype As Integer = 0,
		Optional prefix As String = "", Optional detailed As Boolean = False)
		' With no materials the result is an empty string, even for the header-bearing report
		' types.
		If getAllMats(localDoc).Count = 0 Then Return ""
		If reporttype < 2 Then
			Dim i As Integer = 0
			Dim matlist As String = ""
			For Each mat As Material In getAllMats(localDoc)

				' For example, prefix "  " and a material named Glass give the line   "Glass"
				' under report type 0.
				matlist = matlist & prefix & """" & mat.Name & """"
				If reporttype >= 1 Then
					' Mark is written without quotes while Description, Manufacturer and Model are
					' quoted, so commas inside those three don't split columns; the id closes the
					' row unquoted.
					matlist = matlist & "," & GetSetParVal(mat, "Mark",, False) & ","
					matlist = matlist & """" & GetSetParVal(mat, "Description",, False) & ""","
					matlist = matlist & """" & GetSetParVal(mat, "Manufacturer",, False) & ""","
					matlist = matlist & """" & GetSetParVal(mat, "Model",, False) & ""","
					matlist = matlist & mat.Id.ToString
				End If
				matlist = matlist & vbCrLf

			Next

			Return sortList(matlist)
		Else
			' The one-dimensional call supplies the header row, which is joined with commas and
			' put in front of the sorted rows so sorting can't move it.
			Dim ma1() As String = exportMaterials(False, True, localDoc)
			Dim ma(,) As String = exportMaterials(True, , localDoc)
			Dim i As Integer = 0
			Dim limit As Integer = ma.GetUpperBound(0)
			Dim matlist As String

			For i = 0 To limit
				matlist = matlist & prefix
				' All columns but the last are wrapped in quotes by myWrap; the last is quoted
				' only when it holds a comma, e.g. with GetUpperBound(1) = 3, columns 0 to 2 are
				' always wrapped and column 3 only if needed.
				For j = 0 To ma.GetUpperBound(1) - 1
					ma(i, j) = myWrap(ma(i, j), """",)
					matlist = matlist & ma(i, j) & ","
				Next
				If ma(i, ma.GetUpperBound(1)).Contains(",") Then ma(i, ma.GetUpperBound(1)) = """" & ma(i, ma.GetUpperBound(1)) & """"

				matlist = matlist & ma(i, ma.GetUpperBound(1)) & vbCrLf
			Next


			matlist = sortList(matlist)
			Return prefix & arrayToString(ma1, ",") & vbCrLf & matlist

		End If
	End Function

	''' <summary>
	''' An existing 3D view with this name is deleted and rebuilt; if the delete fails, viewCol3d
	''' keeps the old view in use instead of creating one. Family documents without 3D elements,
	''' errors in the family branch, and failed creation all switch to the 2D view "Ref. Level".
	''' Work-plane-based families may get a non-3D view back from sectionBoxNonDatumItemsinView,
	''' which is then cleaned and returned directly.
	''' </summary>
	Public Function setCreate3dView(ByVal vName As String, ByVal localDoc As Document)
		transStart("fixviews")

		Dim viewcollector = New FilteredElementCollector(localDoc)
		Dim vcolltest As List(Of Element) = viewcollector.OfClass(GetType(View)).ToElements

		Dim correctdate As New XYZ(1, 1, -1)

		Dim viewCol3d As Boolean = False
		Dim viewExist As View = getViewByName(vName, localDoc, ViewType.ThreeD)
		Dim viewInt = Nothing
		If viewExist IsNot Nothing Then
			viewInt = TryCast(viewExist, View3D)
		End If

		If viewInt IsNot Nothing Then
			Try
				localDoc.Delete(viewInt.Id)
			Catch ex As Exception
				viewCol3d = True
			End Try
		End If
		Dim family3dView As Boolean

		family3dView = has3Delements(localDoc)


		If localDoc.IsFamilyDocument Then
			Try
				If family3dView Then
					If Not viewCol3d Then viewInt = create3d(localDoc)

					Dim placeType As FamilyPlacementType = localDoc.OwnerFamily.FamilyPlacementType
					If placeType.Equals(FamilyPlacementType.WorkPlaneBased) Then
						Dim view2 = sectionBoxNonDatumItemsinView(viewInt, localDoc)
						Dim vType As ViewType = view2.ViewType
						If vType.Equals(ViewType.ThreeD) Then
							viewInt = view2
						Else
							hideCatsinIcon(view2)
							' The transaction is closed before returning because hideCatsinIcon
							' doesn't close it.
							transStop()
							Return view2

						End If
					End If

				Else
					' setCreate2dView opens its own transaction, so the current one must be
					' stopped first.
					transStop()
					setCreate2dView("Ref. Level", localDoc)
					Exit Function
				End If
			Catch ex As Exception
				errlogString = errlogString & errFiller & "3D view not appropriate for this file type" & vbCrLf
				transStop()
				setCreate2dView("Ref. Level", localDoc)
				Exit Function
			End Try
			' Family documents skip the project-document creation below and go straight to naming
			' and cleanup.
			GoTo catnotknown
		End If
		If Not viewCol3d Then viewInt = create3d(Nothing)
		If viewInt Is Nothing Then
			errlogString = errlogString & errFiller & "3D view not appropriate for this file type" & vbCrLf
			transStop()
			setCreate2dView("Ref. Level", localDoc)
			Exit Function

		End If
catnotknown:
		' Naming, visibility and preview settings below need an open transaction, so one is
		' reopened if none is active.
		If Not localDoc.IsModifiable Then transStart("fixviews")
		' A rename failure is swallowed so the view is still configured under whatever name it
		' has.
		Try
			viewInt.Name = vName
		Catch ex As Exception
		End Try
		viewInt.Parameter(BuiltInParameter.VIEW_DESCRIPTION).Set(7)

		Dim docSettings As Settings = localDoc.Settings

		For Each cat As Category In docSettings.Categories
			Dim str As String = ""
			Dim vis As Boolean = cat.AllowsVisibilityControl(viewInt)
			' Comparing the string form with True works out the same as testing vis itself.
			If vis.ToString = True Then
				str = cat.Name.ToString
				Dim bl As Boolean = cat.Visible(viewInt)
				' Names containing "eferen" catch reference-type categories; Dimensions is only
				' hidden when it is currently visible.
				If str = "Walls" Or str = "Floors" Or str = "Ceilings" _
		  Or str Like "*eferen*" Or (str = "Dimensions" And bl = True) Then
					cat.Visible(viewInt) = False
				End If
			End If
		Next
		Dim previewSettings As DocumentPreviewSettings =
		  localDoc.GetDocumentPreviewSettings()
		' ForceViewUpdate makes the preview image regenerate from the new view right away.
		previewSettings.PreviewViewId = viewInt.Id
		previewSettings.ForceViewUpdate(True)

		transStop()

		Return viewInt

	End Function
	''' <summary>
	''' Hides walls, reference-type categories and visible dimensions in the view, logging each one,
	''' plus text notes for one specific family category, then makes the view the document preview.
	''' It starts no transaction, so the caller must have one open, and it reads OwnerFamily, so it
	''' is meant for family documents.
	''' </summary>
	Public Function hideCatsinIcon(ByVal vint As View)
		Dim localDoc As Document = vint.Document
		Dim docSettings As Settings = localDoc.Settings
		Dim thisCat As Category
		For Each cat As Category In docSettings.Categories
			Dim str As String = ""
			Dim vis As Boolean = cat.AllowsVisibilityControl(vint)
			If vis.ToString = True Then
				str = cat.Name.ToString
				Dim bl As Boolean = cat.Visible(vint)
				If str = "Walls" Or str Like "*eferen*" Or
		 (str = "Dimensions" And bl = True) Then

					errlogString = errlogString & errFiller & "Turning off " & str & " in " & localDoc.PathName & vbCrLf
					cat.Visible(vint) = False
				End If
			End If
		Next
		If localDoc.OwnerFamily.FamilyCategory.Id.IntegerValue = -2003000 Then
			thisCat = localDoc.Settings.Categories(BuiltInCategory.OST_TextNotes)
			If thisCat IsNot Nothing Then thisCat.Visible(vint) = False
		End If
		Dim previewSettings As DocumentPreviewSettings =
		  localDoc.GetDocumentPreviewSettings()
		previewSettings.PreviewViewId = vint.Id
		previewSettings.ForceViewUpdate(True)
		Return vint
	End Function

	''' <summary>
	''' Takes the first view, in collector order, named "Sheet", "Ref. Level" or "Level 1"; an empty
	''' collector returns Nothing silently, while no match is logged before returning Nothing. Views
	''' whose Name can't be read are skipped.
	''' </summary>
	Public Function setCreate2dView(ByVal vName As String, ByVal doc As Document)
		Dim collector = New FilteredElementCollector(doc)
		Dim vcolltest As List(Of Element) = collector.OfClass(GetType(View)).ToElements

		If vcolltest.Count = 0 Then Return Nothing
		Dim vint As View = vcolltest(0)
		For Each vi As View In vcolltest

			Try

				If vi.Name = "Sheet" Or vi.Name = "Ref. Level" Or vi.Name = "Level 1" Then
					setCreate2dView = vi
					vint = vi
					GoTo viewFound

				End If
			Catch ex As Exception
			End Try
		Next
		errlogString = errlogString & errFiller & "Sheet/Ref. Level : does not exist" & vbCrLf
		Return Nothing
viewFound:
		' The found view gets the same category hiding as hideCatsinIcon inside its own
		' transaction; the AndAlso guard lets project documents pass without touching OwnerFamily.
		transStart("fixviews")
		Dim docSettings As Settings = doc.Settings
		Dim thisCat As Category
		For Each cat As Category In docSettings.Categories
			Dim str As String = ""
			Dim vis As Boolean = cat.AllowsVisibilityControl(vint)
			If vis.ToString = True Then
				str = cat.Name.ToString
				Dim bl As Boolean = cat.Visible(vint)
				If str = "Walls" Or str Like "*eferen*" Or
			 (str = "Dimensions" And bl = True) Then
					errlogString = errlogString & errFiller & "Turning off " & str & " in " & doc.PathName & vbCrLf
					cat.Visible(vint) = False
				End If
			End If
		Next
		If doc.IsFamilyDocument AndAlso doc.OwnerFamily.FamilyCategory.Id.IntegerValue = -2003000 Then
			thisCat = doc.Settings.Categories(BuiltInCategory.OST_TextNotes)
			If thisCat IsNot Nothing Then thisCat.Visible(vint) = False
		End If
		Dim previewSettings As DocumentPreviewSettings =
		  doc.GetDocumentPreviewSettings()
		previewSettings.PreviewViewId = vint.Id
		previewSettings.ForceViewUpdate(True)

		transStop()
		Return vint
	End Function

	''' <summary>
	''' A missing file sets exist to False but still returns True, so absence is not treated as a
	''' failure. The first malformed or rejected line returns False, leaving parameters read before
	''' it in m_familyParams; the Finally closes the reader on every exit, including Enum.Parse or
	''' ToBoolean exceptions.
	''' </summary>
	Private Function LoadAllFamilyParametersFromFile(ByRef exist As Boolean) As Boolean
		exist = True

		'Get the family parameter data file location
		Dim filename As String = famParameterFile

		If True <> IO.File.Exists(filename) Then
			exist = False
			Return True
		Else
			errlogString = errlogString & errFiller & "Parameters file: " & filename & vbCrLf

		End If


		Dim fStream As System.IO.FileStream = Nothing
		Dim sReader As System.IO.StreamReader = Nothing

		'Start to read the file
		fStream = New FileStream(filename, FileMode.Open, FileAccess.Read)
		sReader = New StreamReader(fStream)
		Try
		Dim line As String = String.Empty
		Dim lineno As Integer = 0
		'Read data here by the IsInstance value in family 
		While (InlineAssignHelper(line, sReader.ReadLine()) IsNot Nothing)
			lineno = lineno + 1

			'skip the empty line
			Dim mc As Match
			mc = Regex.Match(line, "^\s*$")
			If mc.Success Then Continue While

			'skip the commented line
			mc = Regex.Match(line, "^\s*['#''*'].*")
			If mc.Success Then Continue While

			'The parameter data line follows the format as:
			'paramName builtInGroupName dataType isInstance
			Dim pa() As String = Regex.Split(line, "\s+")
			Dim pAllData As List(Of String) = New List(Of String)

			For Each param As String In pa
				mc = Regex.Match(param, "^\s*$")
				If mc.Success Then Continue For
				pAllData.Add(param)
			Next

			' A line must split into four fields or five, the fifth being the default value.
			If 5 <> pAllData.Count And pAllData.Count <> 4 Then
				MsgBox("Loading family parameter data from ""FamilyParam.txt""." & vbCrLf & "Line [""" & line & "]""doesn't follow the valid format." & vbLf)
				Return False
			End If

			'Prepare each piece of parameter data here
			Dim paramName As String = pAllData(0)
			Dim paramGroup As String = pAllData(1)

			' A qualified group such as BuiltInParameterGroup.PG_DATA becomes PG_DATA, the extra 1
			' skipping the dot; the same is done for a ParameterType prefix below.
			Dim mg As Integer = paramGroup.ToLower.IndexOf("builtinparametergroup")
			If mg >= 0 Then
				paramGroup = paramGroup.Substring(mg + 1 + "builtinparametergroup".Length)
			End If
			Dim bipg As BuiltInParameterGroup = [Enum].Parse(GetType(BuiltInParameterGroup), paramGroup)

			Dim paramType As String = pAllData(2)
			If 0 <= InlineAssignHelper(mg, paramType.ToLower.IndexOf("parametertype")) Then
				paramType = paramType.Substring(mg + 1 + "parametertype".Length)
			End If
			' Convert.ToBoolean accepts True or False in any case and throws on other text.
			Dim paramInstance As Boolean = System.Convert.ToBoolean(pAllData(3))
			Dim defVal As String = ""
			' With only four fields the index lookup throws and defVal stays empty.
			Try
				defVal = pAllData(4)
			Catch ex As Exception
			End Try

			'Create the family parameter
			Dim paramData As FamilyParam = Nothing
			Dim bipt As Autodesk.Revit.DB.ForgeTypeId = getBuiltInParameterTypeForge(paramType)
			paramData = New FamilyParam(paramName, bipg, bipt, paramInstance, defVal)

			'existing parameter
			Try

				' A True result from chkDeleteProjParameter rejects the parameter and stops the
				' whole load.
				If chkDeleteProjParameter(paramName) = False Then
					m_familyParams.Add(paramName, paramData)
				Else
						errlogString = errlogString & errFiller & "Parameters Adding Failed for " + paramData.Name + ". Parameter exists." & vbCrLf

					Return False
				End If

			Catch ex As Exception
				errlogString = errlogString & errFiller & "Parameters Adding Failed for " & paramName & ". " & ex.Message & vbCrLf
				Return False
			End Try

		End While
		Finally
			sReader.Close()
		End Try
		Return True

	End Function
	''' <summary>
	''' Pointing the application at the file must come before OpenSharedParameterFile, which reads
	''' whichever file is set; a missing file returns True with exist False.
	''' </summary>
	Private Function LoadAllSharedParametersFromFile(ByRef exist As Boolean) As Boolean
		exist = True
		If False = System.IO.File.Exists(tbSharedParFile) Then
			errlogString = errlogString & "Failed: Shared parameters file does not exist" & vbCrLf
			exist = False
			Return True
		End If

		m_sharedFilePath = tbSharedParFile
		app.SharedParametersFilename = tbSharedParFile

		'Begin to load the shared parameters
		Try
			m_sharedFile = app.OpenSharedParameterFile()
		Catch ex As Exception
			errlogString = errlogString & ex.Message + ex.StackTrace & vbCrLf
			Return False
		End Try

		Return True

	End Function
	''' <summary>
	''' Stops at the first step that returns False, so shared parameters are only added after family
	''' parameters succeed.
	''' </summary>
	Public Function AddAllParameters() As Boolean
		If False = AddFamilyParametersFromFile() Then Return False

		If False = AddSharedParameterForge("All") Then Return False
		Return True
	End Function
	''' <summary>
	''' Fails only when the family file exists on disk and nothing was loaded; an unsaved family
	''' with no parameters falls through and returns True. Each failure to add is logged without
	''' stopping the loop, and the result is True once the loop ends.
	''' </summary>
	Private Function AddFamilyParametersFromFile() As Boolean

		m_familyFilePath = fdoc_shared.PathName

		If System.IO.File.Exists(m_familyFilePath) = True AndAlso m_familyParams.Count = 0 Then
			errlogString = errlogString & errFiller & "No family parameter available for adding." & vbCrLf
			Return False
		End If

		'First check whether the parameters exist
		For Each famParam As FamilyParameter In m_manager.Parameters
			Dim paramName As String = famParam.Definition.Name
			If m_familyParams.ContainsKey(paramName) Then
				Dim param As FamilyParam = m_familyParams(paramName)
				errlogString = errlogString & errFiller & "Line " & param.Value & ": paramName """ & param.Name & """already exists in the family document." & vbCrLf
			End If
		Next

		'Do working here for each parameter
		For Each param As FamilyParam In m_familyParams.Values
			Try
				'Error/Debug Information. Does not affect the running result.
				errlogString = errlogString & errFiller & "Adding parameter: " & param.Name & " to " & fdoc_shared.PathName & vbCrLf

				Dim defGroup As ForgeTypeId

				' AddParameter takes a ForgeTypeId group, so the enum read from the file is
				' converted first.
				defGroup = ParameterUtils.GetParameterGroupTypeId(param.Group)

				m_manager.AddParameter(param.Name, defGroup, param.Type, param.IsInstance)
				getSetParValForAllTypes(fdoc_shared, m_manager.Parameters, param.Name, param.Value)
			Catch ex As Exception
				errlogString = errlogString & errFiller & "Error in adding parameter: " + ex.Message + ex.StackTrace & vbCrLf
				' When adding fails, for example for an existing name, the file's default value is
				' still written to every type.
				getSetParValForAllTypes(fdoc_shared, m_manager.Parameters, param.Name, param.Value)
			End Try
		Next param

		Return True

	End Function

End Class
