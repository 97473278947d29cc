' Exports the Revit schedules selected in scheduleExportForm to CSV, text or Excel files. Execute
' stores the application and active UI document in shared fields, initialises the document helper
' and then runs main. main exports each selected visible schedule and records the file paths in
' sorted lists. It can then turn the CSVs into one workbook per schedule or into one multi-sheet
' workbook, and it finishes by showing a log and opening the folder or file.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

<Autodesk.Revit.Attributes.Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class scheduleExport
    Implements IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String,
    ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        ' we get the app and the doc 
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        main()
        ' Result.Succeeded is returned even when the dialog is cancelled or the export aborts,
        ' because main exits without signalling either case.
        Command.batchMode = False
        Return Result.Succeeded
    End Function

    Sub main()

        Dim form As New scheduleExportForm
        Dim dgFilter As New dgAddFiltersNew(form.dgv, Nothing, False, True, 0, False, Nothing, False)
        Dim dir As String = Command.artemp
        If form.ShowDialog = DialogResult.OK Then
            ' A folder is only asked for when files are kept on disk. With only Excel and
            ' multi-sheet checked, dir stays Command.artemp and the CSVs there are only
            ' intermediates.
            If form.cbMultiSheet.Checked = False Or form.cbCSV.Checked Or form.cbTxt.Checked Then
                Dim abort As Boolean = False
                dir = getFileNameOrPath(MYactiveDoc.doc.PathName, True, False)
                ' Browsing starts at the active document's folder, and cancelling ends the command
                ' with nothing exported.
                dir = browseForFolder(dir, "Folder for generated reports" & vbCrLf & dir, abort)
                If abort Then Exit Sub
            End If
            Dim opt As New ViewScheduleExportOptions With {
                .FieldDelimiter = ",",
                .Title = form.cbTitle.Checked
                }
            ' The text export sets no FieldDelimiter, so it keeps the Revit default, unlike the
            ' comma-separated CSV options.
            Dim optTxt As New ViewScheduleExportOptions With {
                .Title = form.cbTitle.Checked
                }
            Dim sLog As String = ""
            ' alCSV maps every exported path to its schedule name, and alSheets holds only the CSV
            ' paths used to build workbooks. SortedList orders entries by path, so sheets follow
            ' file-name order rather than grid order, and a repeated path makes Add throw.
            Dim alCSV As New SortedList(Of String, String)
            Dim alSheets As New SortedList(Of String, String)
            For Each row As DataGridViewRow In form.dgv.SelectedRows
                If row.Visible Then
                    If row.Visible Then
                        ' Column 0 holds the schedule's element id. Column 1 holds the text
                        ' appended to the project prefix, so prefix "P1-" and "Doors" give
                        ' "P1-Doors.csv".
                        Dim vs As ViewSchedule = myGetElement(New ElementId(CInt(row.Cells(0).myValue)), Nothing)
                        Dim file As String = (form.tbProject.Text & row.Cells(1).myValue & ".csv").myValidFileName("-")
                        Dim sheetName As String = vs.Name
                        ' A CSV is written for Excel output too, because the workbooks are built
                        ' from these CSVs.
                        If (form.cbCSV.Checked OrElse form.cbXlsx.Checked) Then
                            ' The schedule is exported only when fileDelete returns True for the
                            ' target path.
                            If fileDelete(dir & file, False) Then
                                vs.Export(dir, file, opt)
                                alCSV.Add(dir & "\" & file, sheetName)
                                alSheets.Add(dir & "\" & file, sheetName)
                            End If
                        End If
                        If form.cbTxt.Checked Then
                            file = (form.tbProject.Text & row.Cells(1).myValue & ".txt").myValidFileName("-")
                            sheetName = vs.Name
                            If fileDelete(dir & file, False) Then
                                vs.Export(dir, file, optTxt)
                                alCSV.Add(dir & "\" & file, sheetName)
                            End If
                        End If
                    End If
                End If
            Next
            ' An empty alCSV means no file was exported, whatever the reason.
            If alCSV.Count > 0 Then
                If form.cbXlsx.Checked Then
                    If form.cbMultiSheet.Checked = False Then
                        For Each fil As String In alSheets.Keys
                            Dim arrary As String(,) = ExcelReadCSV(fil, 0, 0, False, -1, "", False)
                            ' The workbook takes the CSV's folder and base name, with an .xlsx
                            ' extension.
                            Dim newName As String = getFileNameOrPath(fil, True, False) & (getFileNameOrPath(fil, False, True) & ".xlsx").myValidFileName("-")
                            ExcelWrite(newName, arrary, Nothing, True, False, False, Nothing, Not form.cbOverWrite.Checked, False, True, Nothing, False, False, ":")
                            sLog += "File Created{" & newName & "}"
                            If form.cbCSV.Checked = False Then fileDelete(fil, True)
                        Next
                        advancedErrorlogbox(sLog, "Report Creation Log", "OK", "{", "}", "Information{Name", False, "EXPORT SCHEDULES", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                        ArExplorer(dir)
                    Else
                        Dim abort As Boolean = False
                        Dim newName As String = browseForExcelFile(form.tbProject.Text & ".xlsx", getFileNameOrPath(MYactiveDoc.doc.PathName, True, False), False, "Export File", True, False, abort)
                        If abort Then Exit Sub
                        ' If the chosen workbook cannot be cleared, the routine stops before any
                        ' sheet is written.
                        If fileDelete(newName, True) Then
                            sLog += "File Created{" & newName & "}"
                            Try
                                ' Keys(x) and Values(x) stay paired, so each CSV becomes a sheet
                                ' named after its schedule.
                                For x = 0 To alSheets.Keys.Count - 1
                                    Dim fil As String = alSheets.Keys(x)
                                    Dim arrary As String(,) = ExcelReadCSV(fil, 0, 0, False, -1, "", False)
                                    ExcelWriteAppendSheet(newName, alSheets.Values(x), arrary, Nothing, False, False, False, Nothing, False, False, True, Nothing, False)
                                    sLog += newName & "{ Created Sheet{" & alSheets.Values(x) & "}"
                                    If form.cbCSV.Checked = False Then fileDelete(fil, True)
                                Next
                            Catch ex As Exception
                                MsgBox(ex.Message & vbCrLf & ex.StackTrace)
                            End Try
                        Else
                            MsgBox("File not overwritten. Routine Aborted.")
                            Exit Sub
                        End If

                        advancedErrorlogbox(sLog, "Report Creation Log", "OK", "{", "}", "Information{Name{Sheet", False, "EXPORT SCHEDULES", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                        ArExplorerSelFile(newName, 0)
                    End If
                End If
                ' The plain files are listed by file name only when no workbook was requested.
                If Not form.cbXlsx.Checked And (form.cbCSV.Checked OrElse form.cbTxt.Checked) Then
                    For Each fil As String In alCSV.Keys
                        sLog += "File Created{" & getFileNameOrPath(fil, False, False) & "}"
                    Next
                    advancedErrorlogbox(sLog, "Report Creation Log", "OK", "{", "}", "Information{Name", False, "EXPORT SCHEDULES", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                    ArExplorer(dir)
                End If
            Else
                MsgBox("No schedules selected")
            End If
        Else
            Exit Sub
        End If
    End Sub
End Class
