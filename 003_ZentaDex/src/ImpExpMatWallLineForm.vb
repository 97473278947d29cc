' Backs a dialog for choosing the spreadsheet file and add, delete, update and wall-kind options
' used to import or export one kind of Revit data, picked by the id given to the constructor. The
' constructor stores that id in the shared Sid and calls setvars with mode False. Closing the form
' calls setvars again with mode True and the same Sid, so both calls use the same setting keys.
' The menu handlers rebuild the path by keeping the current file name and putting it under the
' project or central folder, with or without an exports subfolder.
Imports Autodesk.Revit.DB

Public Class ImpExpMatWallLineForm
	Public Shared Sid As String
	''' <summary>
	''' Starts True and is set False only for "Wall" and unmatched ids. Because it is Shared and
	''' nothing here sets it back to True, it stays False for later forms in the same session.
	''' </summary>
	Public Shared isCSV As Boolean = True

	Private Sub cmdDir_Click(sender As Object,
													 e As EventArgs) Handles _
														cmdDir.Click
		Dim filename As String = tbFile.Text
		Dim result As String = browseForExcelFile(filename, Nothing, False, "File for excel import/export", False, False, False)
		If result IsNot Nothing Then
			tbFile.Text = result
		End If
	End Sub
	Private Sub Button3_Click(sender As Object,
													  e As EventArgs) Handles _
														 cmdEdit.Click
		' The path is wrapped in double quotes so a path containing spaces is passed as one
		' argument.
		ExcelOpen($"""{tbFile.Text}""", False, False)
	End Sub

	Public Sub setvars(mode As Boolean, Optional id As String = "Mat")
		Dim dirFile As String
		Dim hlpKywrd As String
		getsetForm(Me, mode, formControls.setFormLocationType.resizeFormOnly, True, False, False, "", False, Nothing)

		' The id picks the default file name and the help topic. For example, "Wall" gives a
		' default of arSaveTo & excelFileName("importwalls") and setting keys "importWall",
		' "XLSWall" and "AddWall".
		Select Case id
			Case "Mat"
				dirFile = arSaveTo & excelFileName("importmaterials")
				HelpProvider1.SetHelpKeyword(Me, "MATERIALS IMPORT / EXPORT")
			Case "line"
				dirFile = arSaveTo & excelFileName("importlines")
				HelpProvider1.SetHelpKeyword(Me, "IMPORT EXPORT LINES")
			Case "fillpattern"
				dirFile = arSaveTo & excelFileName("importfillpat")
				HelpProvider1.SetHelpKeyword(Me, "IMPORT EXPORT FILL PATTERNS")
			Case "objectstyles"
				dirFile = arSaveTo & excelFileName("importobjectstyles")
				HelpProvider1.SetHelpKeyword(Me, "IMPORT EXPORT OBJECT STYLES")
			Case "Wall"
				dirFile = arSaveTo & excelFileName("importwalls")
				HelpProvider1.SetHelpKeyword(Me, "IMPORT EXPORT WALLS")
				isCSV = False
			Case Else
				dirFile = arSaveTo & excelFileName("importother")
				HelpProvider1.SetHelpKeyword(Me, "IMPORT EXPORT")
				isCSV = False
		End Select

		hlpKywrd = "import" & id
		getSetStrVar(hlpKywrd, tbFile.Text, "XLS" & id, mode, dirFile, False, Nothing)
		getSetIntVar(hlpKywrd, cbAdd.Checked, "Add" & id, mode, True)
		getSetIntVar(hlpKywrd, cbDelete.Checked, "Delete" & id, mode, True)
		getSetIntVar(hlpKywrd, cbUpd.Checked, "Update" & id, mode, True)
		' These three keys have no id suffix, so every category shares the Basic, CWall and Stack
		' choices.
		getSetIntVar(hlpKywrd, cbBasic.Checked, "Basic", mode, True)
		getSetIntVar(hlpKywrd, cbCwall.Checked, "CWall", mode, True)
		getSetIntVar(hlpKywrd, cbStack.Checked, "Stack", mode, True)

		' Central-path options apply only to workshared documents, so their menu items are hidden
		' otherwise.
		If Not MYactiveDoc.doc.IsWorkshared Then
			UseCentralPathExportsToolStripMenuItem.Visible = False
			UseCentralPathToolStripMenuItem.Visible = False
		End If
	End Sub

	Public Sub New(calledId As String)

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		HelpProvider1.HelpNamespace = arHelpFile
		' Sid is kept so that FormClosed can pass setvars the same id the form was opened with.
		Sid = calledId
		setvars(False, calledId)
	End Sub

	Private Sub tbFile_TextChanged(sender As Object,
																 e As EventArgs) Handles _
																	tbFile.MouseDoubleClick
		ArExplorerSelFile(tbFile.Text, 0)
	End Sub

	Private Sub cmdExport_Click(sender As Object, e As EventArgs) Handles cmdExport.Click
		' With no file set, the browse dialog opens. If the user still picks nothing, DialogResult
		' is set to Abort, which ends a modally shown form.
		If tbFile.Text = "" Then
			MsgBox("You have not set your export file. ")
			cmdDir_Click(Nothing, Nothing)
			If tbFile.Text = "" Then
				DialogResult = DialogResult.Abort
				Exit Sub
			End If
		End If
	End Sub

	Private Sub ImpExpMatWallLineForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
		setvars(True, Sid)
	End Sub

	Private Sub UseProjectFolderToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseProjectFolderToolStripMenuItem.Click

		' Joins the active document's folder with the file-name part of the current text.
		Dim pFld As String = getFileNameOrPath(MYactiveDoc.doc.PathName, True, False)
		Dim tFile As String = getFileNameOrPath(tbFile.Text, False, False)
		tbFile.Text = addSlashtoFolder(pFld) & tFile
	End Sub
	Private Sub UseCentralPathToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseCentralPathToolStripMenuItem.Click

		Dim cFld As String = getFileNameOrPath(getFullRevitProjectPath(MYactiveDoc.doc), True, False)
		Dim tFile As String = getFileNameOrPath(tbFile.Text, False, False)
		tbFile.Text = addSlashtoFolder(cFld) & tFile

	End Sub
	Private Sub UseProjectFolderExportsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseProjectFolderExportsToolStripMenuItem.Click

		Dim pFld As String = addSlashtoFolder(getFileNameOrPath(MYactiveDoc.doc.PathName, True, False))
		Dim tFile As String = getFileNameOrPath(tbFile.Text, False, False)
		' The exports folder is created on demand. If creation throws, the text is left unchanged
		' and a message is shown.
		pFld &= "exports\"
		If Not System.IO.Directory.Exists(pFld) Then
			Try
				If System.IO.Directory.CreateDirectory(pFld) IsNot Nothing Then
					tbFile.Text = pFld & tFile
				End If
			Catch ex As Exception
				MsgBox("Unable to access/create directory: " & pFld)
			End Try
		Else
			tbFile.Text = pFld & tFile
		End If

	End Sub
	Private Sub UseCentralPathExportsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UseCentralPathExportsToolStripMenuItem.Click

		' Same as the project-folder exports option, but the folder comes from
		' getFullRevitProjectPath.
		Dim cFld As String = addSlashtoFolder(getFileNameOrPath(getFullRevitProjectPath(MYactiveDoc.doc), True, False))
		Dim tFile As String = getFileNameOrPath(tbFile.Text, False, False)
		cFld &= "exports\"
		If Not System.IO.Directory.Exists(cFld) Then
			Try
				If System.IO.Directory.CreateDirectory(cFld) IsNot Nothing Then
					tbFile.Text = cFld & tFile
				End If
			Catch ex As Exception
				MsgBox("Unable to access/create directory: " & cFld)
			End Try
		Else
			tbFile.Text = cFld & tFile
		End If

	End Sub

End Class
