' Finds materials in the active Revit document that nothing appears to use, and lets the user pick
' which of them to delete. Execute checks that the Materials workset can be edited, then runs
' DeleteUnusedMaterials. That method starts from every material, keyed by name, and strikes off
' each name it finds on family forms, wall and floor layers, categories, element types and family
' instances. The names left over go to a selection dialog, and the chosen materials are deleted
' inside a transaction that a second dialog commits or rolls back. The helpers read the shared
' mdoc, so Execute must set it before they run.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices

''' <summary>
''' Manual mode means Revit opens no transaction for this command, so the deletions only happen
''' inside the transaction that DeleteUnusedMaterials starts through Utils.transStart.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class DelDupMaterials
	Implements IExternalCommand

	''' <summary>
	''' Shared and set by Execute; MatOnElements, MatOnFloors and MatOnWallLayers always read the
	''' document from here, as does MatOnCategories when no document is passed in.
	''' </summary>
	Public Shared mdoc As UIDocument
	Public Shared app As Autodesk.Revit.ApplicationServices.Application
	Public Shared commandData As ExternalCommandData

	Public Shared slist As New SortedList

	''' <summary>
	''' Every log and dialog string in this class is built as rows ending in "&gt;", with fields
	''' split by "&lt;", for example "Wall Layer&lt;Brick&gt;".
	''' </summary>
	Dim rowsplitchar As String = ">"
	Dim fieldsplitchar As String = "<"
	''' <summary>
	''' Collects "label&lt;name&gt;" rows from the category, floor and wall helpers, and keeps
	''' growing across calls on the same instance.
	''' </summary>
	Dim errlog As String = ""

	Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

		Dim uiapp As UIApplication = commandData.Application
		Dim newapp As Autodesk.Revit.ApplicationServices.Application = uiapp.Application

		Dim curDoc As Document = commandData.Application.ActiveUIDocument.Document
		mdoc = commandData.Application.ActiveUIDocument

		Utils.myDocInit(commandData)
		Call timedLicenseCheck.regularCheckLicense()


		' The same call, with True as its second argument, supplies the text shown after "Current
		' owner is" in the message.
		If Not (Utils.getWSIsEditable("Materials", False, Nothing)) Then
			MsgBox("Materials are not currently editable. Current owner is " & Utils.getWSIsEditable("Materials", True, Nothing))
			Return Result.Failed
		End If

		' The first pass stops with "Import" before showing any dialog when imports exist, so the
		' user can decide here whether to rerun with the import check switched off.
		Dim n As String = DeleteUnusedMaterials(curDoc)
		If n = "Import" Then
			If MsgBox("Imported items are in Model. Used materials may be listed. Continue processing?", MsgBoxStyle.YesNo) = vbYes Then
				DeleteUnusedMaterials(curDoc, True)
			End If
		End If


	End Function

	Public Function DeleteUnusedMaterials(ByVal localDoc As Document, Optional ByVal ignoreImports As Boolean = False) As String
		Dim res As DialogResult
		Dim tmpstr As String = ""

		Dim flist As List(Of Element)
		Dim ilist As List(Of Element)
		' Any ImportInstance makes the scan unreliable, so the method returns early unless the
		' caller has already agreed to ignore imports.
		If ((New FilteredElementCollector(localDoc).OfClass(GetType(ImportInstance)).ToElements).Count > 0) And ignoreImports = False Then
			Return "Import"
		End If

		Dim i As Integer = 0
		Dim delstr As String = ""
		Dim errs As String = ""
		Dim flist2 As ICollection(Of Element)

		Dim tmpID As ElementId

		Dim mlist As New SortedList(Of String, Material)
		Dim tmpMlist As New SortedList(Of String, Material)

		Dim tmpstring = ""

		' Matching from here on is by material name only: a material counts as used as soon as its
		' name turns up anywhere, and removing the key takes it off the deletion candidates.
		mlist = Utils.listAllMats(localDoc)

		If mlist.Count = 0 Then
			Return ""
		End If

		Dim failmats As String()

		Dim sparams As ParameterSet
		Dim sparam As Parameter
		Dim sitem As Element

		' An exception anywhere in this Try ends the scan of all the remaining form classes, and
		' it is swallowed silently; names already removed stay removed.
		Try
			For i = 1 To 5
				Dim datacoll2 As FilteredElementCollector = New FilteredElementCollector(localDoc)

				If i = 1 Then
					flist2 = datacoll2.OfClass(GetType(Revolution)).ToElements
				ElseIf i = 2 Then
					flist2 = datacoll2.OfClass(GetType(Extrusion)).ToElements
				ElseIf i = 3 Then
					flist2 = datacoll2.OfClass(GetType(Blend)).ToElements
				ElseIf i = 4 Then
					flist2 = datacoll2.OfClass(GetType(Sweep)).ToElements
				ElseIf i = 5 Then
					flist2 = datacoll2.OfClass(GetType(SweptBlend)).ToElements
				End If

				If flist2.Count > 0 Then
					For Each item As Element In flist2
						sparams = item.Parameters
						' Each form's "Material" parameter holds an element id; when that id
						' resolves to no Material, the form is skipped.
						sparam = (item.ParametersMap).Item("Material")
						Dim mat As Material = localDoc.GetElement(sparam.AsElementId)
						If mat Is Nothing Then Continue For
						tmpstring += mat.Name & ":" & mlist.ContainsKey(mat.Name) & vbCrLf
						If mlist.ContainsKey(mat.Name) Then
							tmpstring += "3d Item" & Me.fieldsplitchar & mat.Name & Me.rowsplitchar
							mlist.Remove(mat.Name)
						End If
					Next
				End If
			Next
		Catch ex As Exception

		End Try
		' Each helper takes the list ByRef and removes the names it finds, so what survives these
		' four calls has not been seen on layers, categories or element types.
		Call MatOnWallLayers(mlist)
		Call MatOnCategories(mlist)
		Call MatOnFloors(mlist)
		Call MatOnElements(mlist)

		flist = (New FilteredElementCollector(localDoc).OfClass(GetType(FamilyInstance))).ToElements

		Try
			If flist.Count > 0 Then
				Dim fi As FamilyInstance
				Dim tmplist As List(Of ElementId)
				Dim fmat As Autodesk.Revit.DB.Material
				For Each fi In flist
					' False gives the geometry materials; True adds paint materials applied to the instance faces.
					tmplist = New List(Of ElementId)(fi.GetMaterialIds(False))
					tmplist.AddRange(fi.GetMaterialIds(True))
					Dim f As List(Of Autodesk.Revit.DB.Material) = Utils.IDsetAsMaterialSet2014(tmplist, Nothing)
					For Each fmat In f
						If mlist.ContainsKey(fmat.Name) Then
							tmpstring += "Family Instance" & Me.fieldsplitchar & fmat.Name & Me.rowsplitchar
							mlist.Remove(fmat.Name)
						End If
					Next
				Next
			End If
		Catch ex As Exception
			MsgBox(ex.Message & ex.StackTrace)

		End Try

		delstr = ""

		' The array has one row per remaining material and two columns, name and Mark; with Count
		' 0 the upper bound is -1 and the array is empty.
		Dim mstr(mlist.Count - 1, 1) As String

		If mlist.Count > 0 Then
			For i = 0 To mlist.Count - 1

				' ElementAt walks the SortedList in key order, so the dialog rows come out sorted
				' alphabetically by material name.
				Dim curmat As KeyValuePair(Of String, Material) = mlist.ElementAt(i)

				mstr(i, 0) = curmat.Key
				mstr(i, 1) = Utils.GetSetParVal(curmat.Value, "Mark", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)

			Next
		End If

		Dim resp = Utils.advancedErrorlogbox(mstr, "Unused Materials. Select for Deletion", "Delete", Me.fieldsplitchar, "Material" & Me.fieldsplitchar & "Code", True, 1, Me.rowsplitchar, True, "PURGE MATERIALS", False, 0, False, Nothing, True, True, False, Nothing, False, False, False, Nothing, Nothing, Nothing, False, "", Nothing, False)
		' A reply of "2" ends the method before any transaction is started, so nothing is deleted.
		If resp = "2" Then

			Return tmpstr
		End If
		If Not String.IsNullOrWhiteSpace(resp) Then
			' The reply is split back into rows with the same separators, and column 0 of each row
			' holds the material name used to look the material up in mlist.
			Dim deletelist(,) As String = Utils.stringToArray(resp, False, Me.rowsplitchar, Me.fieldsplitchar, -1, -1)
			Utils.transStart("ZentaDex", False)

			For i = 0 To deletelist.GetUpperBound(0)
				Dim mat As Material = mlist.Item(deletelist(i, 0))
				' Delete returns the set of removed ids; a result of Nothing is logged as NOT
				' Deleted, and the loop goes on to the next name.
				If localDoc.Delete(mat.Id) IsNot Nothing Then
					delstr += deletelist(i, 0) & Me.fieldsplitchar & "Deleted" & Me.rowsplitchar
				Else
					delstr += deletelist(i, 0) & Me.fieldsplitchar & "NOT Deleted" & Me.rowsplitchar
				End If
			Next
		Else
			MsgBox("Nothing selected for deletion")
			Return tmpstr
		End If

		' Until this second dialog is answered, the deletions are only tentative: OK commits the
		' transaction, and any other reply rolls every deletion back.
		Dim sres As Object = Utils.advancedErrorlogbox(delstr, "Materials Deleted", "Apply", Me.fieldsplitchar, Me.rowsplitchar, "Material" & Me.fieldsplitchar & "Result", False, "PURGE MATERIALS", False, 1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
		If DialogResult.OK = (sres) Then
			Utils.transStop(True, False, False)
		Else
			Utils.transRollBack(True)
		End If

		Return tmpstr
	End Function

	''' <summary>
	''' Category materials are read straight from each category's Material property; localDoc falls
	''' back to the shared mdoc when it is not given.
	''' </summary>
	Public Function MatOnCategories(ByRef lmats As SortedList(Of String, Material), Optional ByVal localDoc As Document = Nothing) As String
		If (localDoc Is Nothing) Then
			localDoc = mdoc.Document
		End If

		Dim cmat As String

		For Each cat As Category In localDoc.Settings.Categories
			If cat.Material IsNot Nothing Then
				cmat = cat.Material.Name
				If lmats.ContainsKey(cmat) Then
					errlog += "Category Material" & Me.fieldsplitchar & cmat & Me.rowsplitchar
					lmats.Remove(cmat)
				End If
			End If
		Next
	End Function
	''' <summary>
	''' Each element type's material name is read from its parameters by Utils.getMatName, and a
	''' matching name is removed without writing anything to errlog.
	''' </summary>
	Public Function MatOnElements(ByRef lmats As SortedList(Of String, Material)) As String
		Dim strname As String
		For Each b As BeamSystemType In New FilteredElementCollector(mdoc.Document).OfClass(GetType(BeamSystemType)).WhereElementIsElementType
			strname = Utils.getMatName(mdoc.Document, b.Parameters)
			If lmats.ContainsKey(strname) Then
				lmats.Remove(strname)
			End If
		Next

		For Each b As CurtainSystemType In New FilteredElementCollector(mdoc.Document).OfClass(GetType(CurtainSystemType)).WhereElementIsElementType
			strname = Utils.getMatName(mdoc.Document, b.Parameters)
			If lmats.ContainsKey(strname) Then
				lmats.Remove(strname)
			End If
		Next

		For Each b As HostedSweepType In New FilteredElementCollector(mdoc.Document).OfClass(GetType(HostedSweepType)).WhereElementIsElementType
			strname = Utils.getMatName(mdoc.Document, b.Parameters)
			If lmats.ContainsKey(strname) Then
				lmats.Remove(strname)
			End If
		Next

		For Each b As MullionType In mdoc.Document.MullionTypes
			strname = Utils.getMatName(mdoc.Document, b.Parameters)
			If lmats.ContainsKey(strname) Then
				lmats.Remove(strname)
			End If
		Next


		For Each b As PanelType In mdoc.Document.PanelTypes
			strname = Utils.getMatName(mdoc.Document, b.Parameters)
			If lmats.ContainsKey(strname) Then
				lmats.Remove(strname)
			End If
		Next

		For Each b As RoofType In New FilteredElementCollector(mdoc.Document).OfClass(GetType(RoofType)).WhereElementIsElementType
			strname = Utils.getMatName(mdoc.Document, b.Parameters)
			If lmats.ContainsKey(strname) Then
				lmats.Remove(strname)
			End If
		Next

		For Each b As SlabEdgeType In New FilteredElementCollector(mdoc.Document).OfClass(GetType(SlabEdgeType)).WhereElementIsElementType
			strname = Utils.getMatName(mdoc.Document, b.Parameters)
			If lmats.ContainsKey(strname) Then
				lmats.Remove(strname)
			End If
		Next
		Return ""
	End Function
	Public Function MatOnFloors(ByRef lmats As SortedList(Of String, Material)) As String
		Dim lname As String

		For Each wType As FloorType In New FilteredElementCollector(mdoc.Document).OfClass(GetType(FloorType)).WhereElementIsElementType
			Try
				' The loop bound is evaluated once, but GetCompoundStructure is called again for
				' each material id. If it returns Nothing, the resulting exception is caught and
				' skips only that floor type.
				For i = 0 To wType.GetCompoundStructure.GetLayers.Count - 1
					lname = Utils.getMatNamebyID((wType.GetCompoundStructure.GetMaterialId(i)))
					If lmats.ContainsKey(lname) Then
						errlog += "Floor Layer" & Me.fieldsplitchar & lname & Me.rowsplitchar
						lmats.Remove(lname)

					End If
				Next
			Catch ex As Exception

			End Try
		Next

		Return ""
	End Function
	Public Function MatOnWallLayers(ByRef lmats As SortedList(Of String, Material)) As String
		Dim lname As String

		For Each wType As WallType In New FilteredElementCollector(mdoc.Document).OfClass(GetType(WallType)).WhereElementIsElementType
			Try
				For i = 0 To wType.GetCompoundStructure.GetLayers.Count - 1
					' Unlike MatOnFloors, the material id here is read from each layer object
					' rather than by index on the structure. Any exception skips only the current
					' wall type.
					lname = Utils.getMatNamebyID(wType.GetCompoundStructure.GetLayers()(i).MaterialId)
					If lmats.ContainsKey(lname) Then
						errlog += "Wall Layer" & Me.fieldsplitchar & lname & Me.rowsplitchar
						lmats.Remove(lname)

					End If
				Next
			Catch ex As Exception

			End Try
		Next

		Return ""
	End Function

End Class
