' Runs the health check over a folder of Revit project files in one batch and writes the combined
' results to an Excel workbook. main shows the options dialog, lets the user open an earlier
' report before starting, and passes the chosen options to procFiles. procFiles collects the .rvt
' files and offers to resume from a marker file that holds the path being processed. It then opens
' each file, optionally purges it, runs healthCheck.main on it and closes it. The results of all
' files are concatenated and written under headers to healthchk.xlsx in the chosen folder, which
' is then opened.
#Region "Imports"
Imports System.IO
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
Public Class healthCheckMulti
	Implements IExternalCommand

	''' <summary>
	''' Family export mode passed on to the health check; main uses NoFamilies unless the ExportAll
	''' or ExportOnce radio button is checked.
	''' </summary>
	Enum FamilyExport
		Undefined
		NoFamilies
		ExportOnce
		ExportAll
	End Enum

	Public Shared mdoc As UIDocument
	Public Shared app As Application
	Public Shared commandData As ExternalCommandData
	Public projDoc As Document
	Private Shared uiapp As UIApplication
	Public Shared scanOutputFile As String = "healthchk.xlsx"
	Public Shared logfile As String = "healthLog.txt"
	Public Shared errFiller As String = " -- "
	Public Shared failedlogString As String = ""
	''' <summary>
	''' The processing log built up during a run and shown with failedlogString when the run is
	''' aborted.
	''' </summary>
	Public Shared errlogString As String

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

		' Passing Nothing makes main fall back to the shared active document.
		main(Nothing)


		transStop(True, False, False)
		Return returnResult
	End Function


	Function main(ByVal doc As Document, Optional ByVal reportOnly As Boolean = False) As String

		If doc Is Nothing Then doc = MYactiveDoc.doc
		Dim ff As New healthCheckMultiForm
		' The dialog reappears after the open-report button is used, so the user can view the
		' previous report and then start a scan; Cancel leaves without processing.
		While True

			If ff.ShowDialog = System.Windows.Forms.DialogResult.OK Then
				' The path is rebuilt from the folder box on each pass, so the report button opens
				' the report for the folder currently entered.
				scanOutputFile = ff.tbDir.Text & "\healthchk.xlsx"
				If ff.ActiveControl.Name = ff.cmdOpenRep.Name Then
					openFileInDefApp(scanOutputFile, False, False)
				Else
					Exit While
				End If
			Else
				Exit Function
			End If

		End While

		' The log keeps its file name but is moved into Command.artemp.
		logfile = Command.artemp & "\" & Path.GetFileName(logfile)

		Dim subdirs As Boolean = ff.cbSubdirectories.Checked
		Dim selectFiles As Boolean = ff.cbSelectFiles.Checked
		Dim expFamilies As FamilyExport = FamilyExport.NoFamilies

		If ff.rbExportAll.Checked Then expFamilies = FamilyExport.ExportAll
		If ff.rbExportOnce.Checked Then expFamilies = FamilyExport.ExportOnce

		procFiles(ff.tbDir.Text, subdirs, selectFiles, ff.cbAudit.Checked, ff.cbIncWarnings.Checked, expFamilies,
				ff.cbPurge.Checked)

	End Function

	''' <summary>
	''' Returns False early when the folder is missing, no file is found or selected, or the resume
	''' prompt ends the run.
	''' </summary>
	Public Function procFiles(ProjFolder As String, Optional ByVal cbSubdir As Boolean = False,
	 Optional ByVal pickFiles As Boolean = True, Optional ByVal cbAudit As Boolean = False,
	 Optional ByVal cbIncWarnings As Boolean = False,
	 Optional ByVal familyExport As FamilyExport = FamilyExport.NoFamilies,
	 Optional ByVal cbPurge As Boolean = False
		) As Boolean

		Dim SpecialEnv = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
		Dim currdoc = MYactiveDoc.doc
		Dim currUidoc = MYactiveUIDoc.uidoc

		If Not Directory.Exists(ProjFolder) Then
			MsgBox("The folder " & ProjFolder & " doesn't exist." & vbLf)
			Return False
		End If

		Dim folderInfo As New DirectoryInfo(ProjFolder)
		Dim mySearchOption As SearchOption = SearchOption.AllDirectories

		If cbSubdir = True Then
			mySearchOption = SearchOption.AllDirectories
		Else
			mySearchOption = SearchOption.TopDirectoryOnly
		End If

		' Only *.rvt files are gathered; when pickFiles is set, the user's selection replaces the
		' list.
		Dim fileList As FileInfo() = folderInfo.GetFiles("*.rvt",
	   mySearchOption)
		If pickFiles Then
			Dim selList As FileInfo() = ProcessFiles.selectFiles(fileList, True)
			If selList Is Nothing OrElse selList.Count = 0 Then
				MsgBox("No RVT file exist / selected in " + ProjFolder + " folder.")
				Return False
			End If
			fileList = selList
		End If
		If fileList.Length = 0 Then
			MsgBox("No RVT file exists in " & ProjFolder & " folder.")
			Return False
		End If

		' The marker file receives each file's path before that file is opened and is deleted only
		' when the loop finishes, so a leftover marker means an earlier run stopped partway.
		Dim fileToStartFromFile = Command.artemp & "currHealth.txt"

		Dim nothingDone = False
		Dim wasCorrectFile = False
		Dim startfilename As String = Nothing
		If IO.File.Exists(fileToStartFromFile) = True Then
			startfilename = textFileRead(fileToStartFromFile, True).Trim
			Dim aff As New abortedFamilyResponseForm(startfilename)
			aff.ShowDialog()
			' rAbort and rOpen end without processing, with rOpen opening the interrupted file
			' instead; rContinue resumes at the marked file and rSkip resumes after it.
			Select Case abortedFamilyResponseForm.response
				Case afResponse.rAbort
					Command.batchMode = False
					Return False
				Case afResponse.rContinue
					nothingDone = True
				Case afResponse.rOpen
					Command.batchMode = False
					Try
						uiapp.OpenAndActivateDocument(startfilename)
					Catch ex As Exception
						MsgBox("Failed to open: " & startfilename & vbCrLf & ex.Message)
					End Try
					Return False
				Case afResponse.rSkip
					nothingDone = True
					wasCorrectFile = True
			End Select
		End If

		errlogString = errlogString & "Processing " & fileList.Length & " files." & vbCrLf
		writelog("", scanOutputFile, False, False, True, False, False, False)

		Dim projDocs As New List(Of Document)

		Dim output As String = ""
		Using ff As New ProgressForm

			ff.HelpButton = True
			ff.Show()
			ff.pBar.Minimum = 0
			ff.pBar.Maximum = fileList.Length
			ff.pBar.Step = 1
			ff.myBringToFront
			ff.Text = "Health Check Progress"

			Dim proCount = 0
			Dim gotFirstprojectAbort As Boolean = False
			Command.batchMode = True

			' clear global variables
			healthCheck.calcMethods.Clear
			For Each RVTFile In fileList

				' Processing stops once authCounter returns False for the running count.
				If Not authCounter(4, 10, proCount) Then Exit For
				proCount = proCount + 1

				ff.pBar.PerformStep()
				System.Windows.Forms.Application.DoEvents()

				If nothingDone Then
					' While resuming, files before the marked one are passed over; with files A,
					' B, C and marker B, Continue processes B and C and Skip processes only C.
					If startfilename.Equals(RVTFile.FullName) = False Then
						Continue For
					Else
						'Found the one to start from
						nothingDone = False
						If wasCorrectFile Then Continue For
					End If
				End If

				' Names such as "MODEL.0003.RVT" (four digits between dots before an R extension)
				' match this pattern and are not processed.
				If Not UCase(RVTFile.Name) Like "*.####.R??" Then
					errlogString = errlogString & vbCrLf & "Processing " & RVTFile.FullName & vbCrLf
					If RVTFile.IsReadOnly Then
						' Only the first read-only file prompts; choosing Continue makes later
						' read-only files be logged and skipped without asking.
						If gotFirstprojectAbort = False Then
							Dim response = errorLog("Project file: """ & RVTFile.FullName & """ is read only. Abort?" & vbLf, "ZentaDex Information", True, False, 20000, "Abort", "Continue")
							If response = True Then
								Abort = True
								GoTo doAbortProcessing
							Else
								gotFirstprojectAbort = True
							End If
						End If
						errlogString = errlogString & errFiller & "ERROR: " & RVTFile.FullName & " is READ ONLY" & vbCrLf
						Continue For
					End If

					' Writing the path before opening means a failure while this file is open
					' leaves its path behind for resuming.
					textFileWrite(fileToStartFromFile, RVTFile.FullName, False, False, False, False, False)
					Dim rvtPath As String = RVTFile.FullName
					projDoc = Nothing
					' Ampersands are doubled because a WinForms label would otherwise treat "&" as
					' a mnemonic prefix and hide it.
					ff.label.Text = RVTFile.FullName.Replace("&", "&&")
					Try
						' The active document is compared case-insensitively and reused rather
						' than opened a second time; it is never closed here.
						If rvtPath.ToLower.Equals(currdoc.PathName.ToLower) Then
							projDoc = currdoc
						Else
							projDoc = app.OpenDocumentFile(ModelPathUtils.ConvertUserVisiblePathToModelPath(rvtPath), New OpenOptions With {.Audit = cbAudit})
						End If

						If cbPurge Then
							Dim purgeCount As Integer = purgeall(projDoc, True, 0, "")
							errlogString = errlogString & "Purged Item Count: " & purgeCount & vbCrLf
						End If

						' The scans read the active document: each file is made active while it is checked.
						MYactiveDoc.doc = projDoc
						Dim res As String = healthCheck.main(projDoc, True, cbIncWarnings, familyExport, ProjFolder)
						' The original active document is restored before the result is checked,
						' so every exit below sees it.
						MYactiveDoc.doc = currdoc
						' An aborted scan exits without writing the workbook or deleting the
						' marker, so the next run offers to resume at this file.
						If res.Equals("Aborted") Then
							If projDoc IsNot currdoc Then projDoc.Close(False)
							Command.batchMode = False
							Exit Function
						End If

						' Only an audited or purged file is closed with Close(), which saves its
						' changes; otherwise changes are discarded, and the active document stays
						' open.
						If projDoc Is currdoc Then
						ElseIf Not cbAudit And Not cbPurge Then
							projDoc.Close(False)
						Else
							projDoc.Close()
						End If

						' A "Failed" result leaves the loop but still writes the workbook with
						' rows gathered from earlier files.
						If res = "Failed" Then
							GoTo noScanOutput
						End If

						output = output & res

						If res.myContainsValue("aborted{failed", "{") Then
							Abort = True
							GoTo noScanOutput
						End If

						System.Windows.Forms.Application.DoEvents()
					Catch ex As Exception
						' Errors while closing are swallowed so a broken document does not stop
						' the batch.
						If projDoc IsNot Nothing AndAlso projDoc IsNot currdoc AndAlso projDoc.IsValidObject Then
							Try
								projDoc.Close(False)
							Catch
							End Try
						End If

						' Only these two exact exception types prompt the user; any other
						' exception is logged with its stack trace, and the loop moves to the next
						' file.
						If ex.GetType.Equals(GetType(Autodesk.Revit.Exceptions.ApplicationException)) Or
								ex.GetType.Equals(GetType(Autodesk.Revit.Exceptions.CorruptModelException)) Then
							Dim response = MsgBox("An error has occured with " & RVTFile.FullName & vbNewLine & ex.Message &
										vbNewLine & "Do you wish to stop processing", MsgBoxStyle.YesNo)
							ArExplorerSelFile(RVTFile.FullName, 0)
							If response = MsgBoxResult.Yes Then
								Abort = True
								GoTo doAbortProcessing
							End If
						Else
							writelog(ex.Message & vbCrLf & ex.StackTrace, "", False, False, False, False, False, False)
						End If
						Continue For
					End Try

				End If

' Reached after each file and from the read-only and error prompts; it acts only when Abort is
' set.
doAbortProcessing:
				If Abort Then
					ff.Hide()
					procFiles = False
					errlogString = errlogString & errFiller & "Aborted" & vbCrLf
					MYactiveDoc.doc = currdoc
					MYactiveUIDoc.uidoc = currUidoc
					' The shared active document and UI document are put back and transactions
					' reinitialised before the log is shown.
					initTrans(True)
					errorLog(failedlogString & vbCrLf & errlogString, "Processing Log", True, False, 0, Nothing, Nothing)
					Command.batchMode = False
					GoTo noScanOutput
				End If
			Next

			' Deleted only when every file has been visited; any jump to noScanOutput leaves the
			' marker in place.
			File.Delete(fileToStartFromFile)

		End Using
noScanOutput:
		Command.batchMode = False
		' The combined output is split on "}" into rows and on "{" into fields, under five column
		' headers.
		Dim a1 = stringToArray(output, False, "}", "{", -1, -1)
		Dim hdrs = stringToSingleArray("Category{Total Items{Issue Items{Min Bar End Val{Colour", "{")

		ExcelWrite(scanOutputFile, a1, hdrs, True, False, False, Nothing, False, False, True, Nothing, False, True, ":")

		' The workbook is opened after every run that reaches this point, including aborted and
		' failed ones.
		openFileInDefApp(scanOutputFile, False, False)

	End Function

End Class
