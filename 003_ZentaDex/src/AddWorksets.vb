' An external Revit command for exporting the project's user workset names to a spreadsheet and
' for creating worksets from a spreadsheet's first column. Execute stores the application and
' active document in shared fields, runs the licence check, and then calls main. main reopens one
' dialog in a loop and dispatches to export or import each time OK is pressed. The shared outFile
' field carries the path from the dialog to both worker functions, so main must set it before
' either runs.
Imports Autodesk
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes
<Transaction(TransactionMode.Manual), Journaling(JournalingMode.UsingCommandData)>
Public Class AddWorksets : Implements Autodesk.Revit.UI.IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Shared WL As Double
    Public Shared WH As Double
    Public Shared L As Double
    Public Shared WallTHickness As Double
    Public Shared outFile As String

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        Dim doc = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        main()

        transStop(True, False, False)
    End Function


    Public Sub main()

        transStart("ImportExport", False)

        Dim frm As New AddWorksetsForm()

        ' Fill in a default path only when the box is empty, so a path the form already holds is
        ' kept.
        If frm.tbFile.Text = "" Then frm.tbFile.Text = Command.arSaveTo & "worksets.xlsx"
        outFile = frm.tbFile.Text

        ' The same form instance is shown again after each action, so path edits carry over
        ' between rounds; Cancel, or OK from any other control, ends the loop.
        While True
            If DialogResult.OK <> frm.ShowDialog Then
                Exit Sub
            End If
            outFile = frm.tbFile.Text
            ' The action is chosen by whichever button had focus when the dialog closed.
            If frm.ActiveControl.Equals(frm.cmdWorksetExport) Then
                worksetExport()
                Continue While
            End If
            If frm.ActiveControl.Equals(frm.cmdWorksetImport) Then
                ' A missing file reopens the dialog instead of reaching the reader.
                If System.IO.File.Exists(outFile) = False Then
                    MsgBox(wrap(outFile, False, False, ",") & " does not exist. Please rectify.")
                    Continue While
                End If
                worksetImport()
                Continue While
            End If
            Exit Sub
        End While


    End Sub

    Public Shared Function worksetImport() As Boolean
        Dim wsTypes As String(,)
        Try
            ' Any exception from the read is reported as the workbook being open elsewhere.
            wsTypes = ExcelRead(outFile, 0, 0, False, -1, "", False, False, False, False, "Select Sheet")
        Catch ex As Exception
            MsgBox("Excel file open. Please close")
            Return False
        End Try
        ' The header check is case-insensitive, so "Workset Name", which is the header export
        ' writes, passes and exported files can be read back.
        If Not wsTypes(0, 0).ToLower.Contains("workset") Then
            MsgBox("File format not correct. Must have 'Workset Name' as the first field")
            worksetImport = False
            Exit Function
        End If
        Dim multipickform1 As New multipickForm
        ' Start one row past the lower bound to skip the header row.
        For x As Int32 = wsTypes.GetLowerBound(0) + 1 To wsTypes.GetUpperBound(0)
            multipickform1.lbMulti.Items.Add(wsTypes(x, 0))
        Next
        Dim wsList As List(Of Workset) = myGetWorksets(MYactiveDoc.doc, WorksetKind.UserWorkset)
        ' A Nothing list is treated as the document not being workshared.
        If wsList Is Nothing Then
            MsgBox("Worksets can only be added to projects that have worksharing enabled.")
            Return False
        End If
        Dim log = ""
        transStart("Workset Import", False)
        If DialogResult.OK = multipickform1.ShowDialog Then
            For Each ws1 As String In multipickform1.lbMulti.SelectedItems
                ' Names that already exist are skipped. Each log entry has the form
                ' "Status{name}", which the log box later splits on the braces.
                If myContainsWorkset(wsList, ws1) = False Then
                    Try
                        Workset.Create(MYactiveDoc.doc, ws1)
                        log = log & "Workset Created{" & ws1 & "}"
                    Catch ex As Exception
                        log = log & "Workset creation FAILED{" & ws1 & "}"
                    End Try
                Else
                    log = log & "Workset Exists{" & ws1 & "}"
                End If

            Next
        End If
        ' This runs even when the pick list is cancelled, closing the transaction that was opened
        ' above.
        transStop(True, False, False)
        advancedErrorlogbox(log, "Workset creation log", "OK", "{", "}", "Info{Workset", False, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, True, Nothing, False)

        worksetImport = True

    End Function

    Public Shared Function worksetExport() As Boolean
        Dim ws2 = "Workset Name"
        Dim ws1 = ""
        Dim worksets2 As List(Of Workset) = myGetWorksets(MYactiveDoc.doc, WorksetKind.UserWorkset)
        If worksets2 Is Nothing OrElse worksets2.Count = 0 Then
            MsgBox("There are no User defined worksets. Nothing to do.")
            ' Exit Function leaves the Boolean result at its default of False.
            Exit Function
        End If
        Dim p As ProgressForm = Utils.progressBar(worksets2.Count, "Exporting Worksets", True)
        For Each ws As Workset In worksets2
            p.pBar.PerformStep()
            ' Each name is followed by "}", so worksets A and B give "A}B}", which stringToArray
            ' then splits into rows.
            ws1 = ws1 & ws.Name & "}"
        Next
        p.Close()
        Dim ws3(,) As String
        ws3 = Utils.stringToArray(ws1, False, "}", "{", -1, -1)
        ' Splitting on commas gives a single-column header, "Workset Name".
        If ExcelWrite(outFile, ws3, ws2.Split(New Char() {","c}), True, False, False, Nothing, True, False, True, Nothing, False, False, ":") = False Then
            MsgBox("Failed to create file " & outFile)
            Exit Function
        End If
        MsgBox("Exported " & CStr(worksets2.Count) & " workset names to " & wrap(outFile, False, False, ","))
        worksetExport = True
    End Function

End Class
