Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.UI
Imports DocumentFormat.OpenXml
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events

Partial Public Class ProcessFiles
    Implements IExternalCommand

    Public Shared Function fileParValSort(fname As String) As Boolean
        If Not (System.IO.File.Exists(fname)) Then
            TaskDialog.Show("Open Excel File", "File does not exist. You must first scan family files.")
            Return False
        End If

        Dim returnValue As Boolean = False
        ' cntrlDirectory is joined without a separator, so it must already end with one.
        Dim newFileName As String = cntrlDirectory & Utils.excelFileName("exiFileParVals")
        If File.Exists(newFileName) Then 'if already present, stop
            ' 1 regenerates, 2 reuses the existing file, and any other answer stops.
            Select Case Utils.getOpenRegenResponse(True, False)
                Case 1 '"Regen File"
                    Try
                        IO.File.Delete(newFileName)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                        Return False
                    End Try
                Case 2 '"Use Pre-Generated File"
                    GoTo opencsv
                Case Else '"Don't Regen; Just Stop"
                    Return False
            End Select
        End If
        'open new
        Dim vf As New fileSpecificVarForm
        Dim scope As Integer
        If vf.ShowDialog = Windows.Forms.DialogResult.OK Then
            If vf.rbAll.Checked Then
                scope = 0
            ElseIf vf.rbFiles.Checked Then
                scope = 2
            ElseIf vf.rbFileTypes.Checked Then
                scope = 1 'File Parameter Value List (File Parameter Name, File Parameter Value, & Family Type Name)
            End If
        Else
            Return False
        End If
        returnValue = True
        Dim bStop As Boolean = False 'silentStop allows the rest of the program to run while stopping this module
        Dim sData(,) As String
        ' Only the "All" scope reads the detailed sheet. If it is absent, the code falls back to
        ' the "Type" sheet at scope 1 after the user agrees.
        If scope = 0 Then
            sData = Utils.ExcelReadCSV(fname, 0, 0, False, 2, "Detailed Type", bStop)
        End If
        ' Exit Function returns the default False.
        If bStop Then Exit Function
        If sData Is Nothing Then
            If scope = 0 Then
                scope = 1
                If MsgBoxResult.No = MsgBox("Your Scan file does not have sufficient detail on parameters. Generate a simpler control file?", vbYesNo) Then
                    Return False
                End If
            End If
            sData = Utils.ExcelReadCSV(fname, 0, 0, False, 2, "Type", bStop)
            If bStop Then Exit Function
            If sData Is Nothing Then '0 = ALl, 1 = File Parameters by Family Type List Parameter Names & Values, 2 = File Parameter Names & Values
                MsgBox("No Parameter details found. Try scanning at a more detailed level.")
                Return False
            End If
        End If
        Dim xValSL As New SortedList 'colname, index
        Dim yValList As New List(Of String)
        If scope = 0 Then
            Try
                For i As Integer = 0 To UBound(sData)
                    ' A key is unique per value, type and column-7 entry, while its value is the
                    ' column-5 entry that the picker shows.
                    Dim iTypeF As String = sData(i, 5) & "|" & sData(i, 4) & "|" & sData(i, 7)
                    If Not xValSL.ContainsKey(iTypeF) Then
                        xValSL.Add(iTypeF, sData(i, 5)) 'index ends up not being helpful
                        yValList.Add(sData(i, 5))
                    End If
                Next
            Catch ex As Exception

            End Try
            'strip postfix
            yValList.Sort()
            Dim yValArr() As String = Utils.parsSelect(yValList.ToArray, True, 0, True, ":", "procFiles")
            If yValArr IsNot Nothing AndAlso yValArr.Count > 0 Then
                Dim xvalsl2 As New SortedList
                For Each currYV In yValArr
                    For tempindex As Integer = 0 To xValSL.Count - 1
                        If CStr(xValSL.GetByIndex(tempindex)) = currYV AndAlso Not xvalsl2.ContainsKey(xValSL.GetKey(tempindex)) Then
                            xvalsl2.Add(xValSL.GetKey(tempindex), xValSL.GetKey(tempindex))
                        End If
                    Next
                Next
                xValSL = xvalsl2
            Else
                Return False
            End If
        End If

        'yparams= parname + parval
        Dim yParSL As New SortedList 'colname, index
        Try
            For i As Integer = 0 To UBound(sData) 'lookAt there are two values in same row that need to get to correct row for value.
                ' Rows whose type column carries a warning text are left out of the row keys.
                If Not sData(i, 3).ToUpper.Contains("WARNING:") Then
                    Dim iTypeF As String = ""
                    If (scope = 0 Or scope = 1) Then
                        iTypeF = sData(i, 0) & "|" & sData(i, 3)
                    ElseIf scope = 2 Then
                        ' Scope 2 ignores the type, so every file collapses to a single row keyed
                        ' "file|All".
                        iTypeF = sData(i, 0) & "|" & "All"
                    End If
                    If Not yParSL.ContainsKey(iTypeF) Then
                        yParSL.Add(iTypeF, iTypeF) 'Add
                    End If
                End If
            Next

        Catch ex As Exception
        End Try

        'write main datasheet
        If scope = 0 Then
            Dim xValSL2 As New SortedList
            ' Columns: 0 file, 1 family type, then one per selected value key at IndX + 2, so
            ' xValSL.Count + 2 columns in all.
            Dim main(yParSL.Count - 1, xValSL.Count + 1) As String 'zero based to add header for all columns; name on keydown; type name as header
            Utils.initArray(main, "NA", False)
            Try
                For i As Integer = 0 To UBound(sData)
                    Dim IndX As Integer = xValSL.IndexOfKey(sData(i, 5) & "|" & sData(i, 4) & "|" & sData(i, 7)) 'index of file param value
                    If IndX <> -1 Then
                        Dim IndY As Integer = yParSL.IndexOfKey(sData(i, 0) & "|" & sData(i, 3)) 'index of family param name
                        If IndY <> -1 Then
                            main(IndY, 0) = sData(i, 0)
                            main(IndY, 1) = sData(i, 3)
                            main(IndY, IndX + 2) = sData(i, 6) 'fill in data for this cell
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try
            'convert to indexed array for writing
            Dim headerArray(xValSL.Count + 2) As String 'zero based to add header for all columns; name on keydown; type name as header 
            headerArray(0) = "File"
            headerArray(1) = "Family Type"
            For k As Integer = 0 To xValSL.Count - 1
                headerArray(k + 2) = xValSL.GetByIndex(k)
            Next
            Utils.ExcelWrite(newFileName, main, headerArray, False, True, False, Nothing, True, False, True, Nothing, False, False, ":")
        Else
            Dim main(yParSL.Count - 1, 1) As String 'zero based to add header for all columns; name on keydown; type name as header
            Dim starti As Integer = 0
            For i As Integer = 0 To yParSL.Count - 1
                Dim currStrin As String = yParSL.GetByIndex(i)
                ' Split at the first "|". Mid is 1-based, hence +2: for "A.rfa|Type1", IndexOf
                ' gives 5 and Mid(…, 7) gives "Type1". Any later "|" stays in the type part.
                main(starti, 0) = Left(currStrin, currStrin.IndexOf("|"))
                main(starti, 1) = Mid(currStrin, currStrin.IndexOf("|") + 2)
                starti += 1
            Next
            Dim tempArr(2) As String
            tempArr(0) = "File"
            tempArr(1) = "Family Type"
            tempArr(2) = "Enter Parameter Name here"
            Utils.ExcelWrite(newFileName, main, tempArr, False, True, False, Nothing, True, False, True, Nothing, False, False, ":")
        End If
opencsv:
        Utils.openFileInDefApp(newFileName, False, False)
        Return returnValue
    End Function
    Public Shared Function famParValSort(fname As String) As Boolean
        'Generate control file
        If Not (System.IO.File.Exists(fname)) Then
            TaskDialog.Show("Open Excel File", "File does not exist. You must first scan family files.")
            Return False
        End If

        Dim returnValue As Boolean = False
        Dim newFileName As String = cntrlDirectory & Utils.excelFileName("exiFamParVals")
        If (System.IO.File.Exists(newFileName)) Then 'if already present, confirm regen
            Select Case Utils.getOpenRegenResponse(True, False)
                Case 1 '"Regen File"
                    Try
                        IO.File.Delete(newFileName)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                        Return False
                    End Try
                Case 2 '"Use Pre-Generated File"
                    GoTo opencsv
                Case Else '"Don't Regen; Just Stop"
                    Return False
            End Select
        End If
        'open new
        Dim vf As New fileSpecificVarForm
        Dim scope As Integer
        returnValue = True
        Dim silentstop As Boolean = False 'silentStop allows the rest of the program to run while stopping this module
        Dim sData(,) As String = Utils.ExcelReadCSV(fname, 0, 0, False, 2, "Parameters", silentstop)
        If silentstop Then Exit Function
        If sData Is Nothing Then '0 = ALl, 1 = File Parameters by Family Type List Parameter Names & Values, 2 = File Parameter Names & Values
            MsgBox("No Family Parameter details found. Try scanning at a more detailed level.")
            Return False
        End If
        'Family Parameter Value List (Family Family Parameter Name, Family Parameter Value, Detailed Type Name & Family Type Name)
        'conditional does not affect time significantly on most recent PC test (1600k rows)
        Dim headks As New SortedList
        Dim prepedHeadKS As New List(Of String) 'colname & Index of first Occurrence 
        Try
            For j = 0 To UBound(sData)
                ' headks keeps one entry per name|value pair, while prepedHeadKS keeps each name
                ' once for the picker.
                Dim hdkkey As String = sData(j, 3) & "|" & sData(j, 4) 'key concatenates names and values for each parameter,index
                If Not headks.ContainsKey(hdkkey) Then
                    headks.Add(hdkkey, sData(j, 3)) 'index ends up not being helpful
                    If Not prepedHeadKS.Contains(sData(j, 3)) Then prepedHeadKS.Add(sData(j, 3))
                    ' Here scope only counts distinct name|value pairs.
                    scope += 1
                End If
            Next
        Catch ex As Exception
        End Try

        'strip postfix
        prepedHeadKS.Sort()
        Dim kvals() As String = Utils.parsSelect(prepedHeadKS.ToArray, True, 0, True, ":", "procFamVars")
        If kvals IsNot Nothing AndAlso kvals.Count > 0 Then
            Dim newheadsks As New SortedList
            For Each currK In kvals
                newheadsks.Add(currK, currK)
            Next
            headks = newheadsks
        Else
            Return False
        End If

        Dim prepData As New SortedList(Of String, SortedList(Of String, String))
        Dim currparam As String = sData(0, 0)
        Dim currParVals As New SortedList(Of String, String)
        Try
            For i As Integer = 0 To sData.GetUpperBound(0) 'lookAt there are two values in same row that need to get to correct row for value.

                ' Rows are grouped by runs of the same file in column 0, so each file's rows must
                ' be contiguous. If a file reappears later, prepData.Add throws on the repeated
                ' key and the catch ends grouping early. A parameter name repeated within one file
                ' keeps its first value.
                If currparam <> sData(i, 0) Then
                    prepData.Add(currparam, currParVals)
                    currparam = sData(i, 0)
                    currParVals = New SortedList(Of String, String)
                End If
                ' After a selection, headks is keyed by bare parameter names, which is what column
                ' 3 is matched against here.
                If headks.Contains(sData(i, 3)) Then 'skip any that are not in kys?
                    Debug.Print(sData(i, 3))
                    If Not currParVals.ContainsKey(sData(i, 3)) Then currParVals.Add(sData(i, 3), sData(i, 4))
                End If
            Next
            prepData.Add(currparam, currParVals) 'final
        Catch ex As Exception
            Debug.Print(ex.Message)
        End Try

        'writedata
        Dim main(prepData.Count - 1, headks.Count) As String 'zero based to add header for all columns; name on keydown; type name as header
        Utils.initArray(main, "NA", False)
        For i As Integer = 0 To prepData.Count - 1
            main(i, 0) = prepData.Keys(i)
            For q As Integer = 0 To prepData(prepData.Keys(i)).Count - 1
                ' Values are placed in the header column of their parameter name, so files with
                ' different sets of selected parameters still line up with headerArray.
                main(i, headks.IndexOfKey(prepData(prepData.Keys(i)).Keys(q)) + 1) = prepData(prepData.Keys(i)).Values(q)
            Next
        Next
        'convert to indexed array for writing
        Dim headerArray(headks.Count + 1) As String 'zero based to add header for all columns; name on keydown; type name as header 
        headerArray(0) = "File"
        For k = 0 To headks.Count - 1
            headerArray(k + 1) = headks.GetByIndex(k)
        Next
        Utils.ExcelWrite(newFileName, main, headerArray, False, True, False, Nothing, True, False, True, Nothing, False, False, ":")
opencsv:
        Utils.openFileInDefApp(newFileName, False, False)
        Return returnValue
    End Function

    Private Function parValFamUpdate(fname As String, Optional localDoc As Document = Nothing) As Boolean
        ' Defaults to the active document, whose path decides which file is reused instead of
        ' opened.
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc
        If Not (System.IO.File.Exists(fname)) Then
            TaskDialog.Show("Open Excel File", "File does not exist. You must first scan family files.")
            Return False
        End If
        Dim sData(,) As String
        Dim silentstop As Boolean = False
        'read new control file to import data
        sData = Utils.ExcelReadCSV(fname, 0, 0, False, -1, "", silentstop)
        If silentstop Then Exit Function
        If sData Is Nothing Then '0 = ALl, 1 = File Parameters by Family Type List Parameter Names & Values, 2 = File Parameter Names & Values
            MsgBox("No Family Parameter details found. Try scanning at a more detailed level.")
            Return False
        End If
        For j As Integer = 0 To sData.GetUpperBound(1) 'process family parameter names
            ' Header names may carry a "|" postfix; only the text before it is used as the
            ' parameter name.
            If sData(0, j).Contains("|") Then sData(0, j) = Left(sData(0, j), sData(0, j).IndexOf("|")) 'remove postfix
        Next
        Dim currDoc As Document = localDoc 'initalise with this project
        Dim currDocUI As UIDocument = MYactiveUIDoc.uidoc
        Dim pf As New ProgressForm
        pf.HelpButton = True
        pf.Show()
        pf.pBar.Minimum = 0
        ' Maximum is the last row index, which equals the number of data rows because row 0 is the
        ' header, so one step per file fills the bar.
        pf.pBar.Maximum = sData.GetUpperBound(0)
        pf.pBar.Step = 1
        ExtensionsModule.myBringToFront(pf)
        Dim fcount As Integer = 0
        For k As Integer = 1 To sData.GetUpperBound(0)
            Dim fullPath = sData(k, 0)
            ' errlogString is shared and is not cleared in this function, so each run appends to
            ' what is already there.
            errlogString &= vbCrLf & "Processing " & fullPath & vbCrLf
            ' Checked before any work on row k, so a refusal stops the batch without opening that
            ' file.
            If Not Utils.authCounter(4, 10, k) Then
                Exit For
            End If
            pf.pBar.PerformStep()
            pf.label.Text = fullPath
            Try
                ' The path is accepted as written, with quotes stripped, or wrapped, since control
                ' files may store it in any of these forms.
                Dim foundPath As String = Utils.existingPathForm(fullPath)
                If foundPath Is Nothing Then
                    errlogString &= "File """ & fullPath & """ was not found." & vbCrLf
                    System.Windows.Forms.Application.DoEvents()
                    Continue For
                Else
                    fullPath = foundPath
                    fdoc_shared = Nothing
                    ' Compared case-insensitively with the active document's path so that document
                    ' is reused rather than opened a second time. It is also never closed below.
                    If fullPath.ToLower = currDoc.PathName.ToLower Then
                        fdoc_shared = currDoc
                    Else
                        fdoc_shared = app.OpenDocumentFile(fullPath)
                    End If
                    MYactiveDoc.doc = fdoc_shared
                    MYactiveFam.famDoc = fdoc_shared
                    Utils.initTrans(True)
                    If fdoc_shared.IsFamilyDocument Then
                        MYactiveDoc.doc = fdoc_shared 'Set current file as family that is opened
                        fcount += 1
                    Else
                        errlogString &= errFiller & fullPath & " is not a family file" & vbCrLf
                        Utils.transStop(True, False, False)
                        If Not fdoc_shared.PathName = currDoc.PathName Then fdoc_shared.Close(False)
                        Continue For
                    End If
                    Dim currfammgr As FamilyManager = fdoc_shared.FamilyManager

                    'start transaction to process file...family, fampars, loadedFamilies
                    Utils.transStart("FamProc", False)
                    errlogString &= errFiller & "Processing All Family Types" & vbCrLf
                    For j As Integer = 1 To sData.GetUpperBound(1) 'process family parameter names
                        Dim valueStr As String = sData(k, j) 'get each column value for current file
                        ' "NA" is the fill value written by initArray in the generators, so
                        ' untouched cells, and the null markers, leave the parameter unchanged.
                        If valueStr = "NA" Or valueStr = "null" Or valueStr = "Null" Then Continue For
                        Dim setSucceed As Boolean = False
                        Utils.GetSetParVal(fdoc_shared.OwnerFamily, sData(0, j), valueStr, False, Nothing, False, Nothing, False, -1, setSucceed, False, Nothing, False, False)
                        If setSucceed Then errlogString &= errFiller & "Updated parameter " & ExtensionsModule.myWrap(sData(0, j), """", False, False) & " to " & ExtensionsModule.myWrap(valueStr, """", False, False) & vbCrLf
                    Next
                    'complete transaction
                    Utils.transStop(True, False, False)
                    ' Save/close
                    Dim sOpt As New Autodesk.Revit.DB.SaveAsOptions
                    sOpt.OverwriteExistingFile = True
                    ' Saved over its own path; OverwriteExistingFile is required for that.
                    fdoc_shared.SaveAs(fdoc_shared.PathName, sOpt)
                    If Not fdoc_shared.PathName.ToLower = currDoc.PathName.ToLower Then fdoc_shared.Close(False) 'prevents closing of model doc
                    System.Windows.Forms.Application.DoEvents()
                End If 'on file path found
            Catch ex As Exception
                errlogString &= errFiller & "Failure in processing : " & sData(k, 0) & vbCrLf & ex.Message & ex.StackTrace & vbCrLf
                Utils.transStop(True, False, False)
                If Not fdoc_shared Is Nothing AndAlso Not fdoc_shared.PathName.ToLower = currDoc.PathName.ToLower Then fdoc_shared.Close(False)
                Continue For
            End Try
            ' Abort is checked only after a file is fully handled, so the current file is saved
            ' before stopping. The active document, UI document and transaction state are then
            ' restored as on normal completion.
            If Utils.Abort Then
                pf.Close()
                ' Assigning to the function name sets the return value before Exit Function.
                parValFamUpdate = False
                errlogString &= errFiller & "Aborted" & vbCrLf
                MYactiveDoc.doc = currDoc
                MYactiveUIDoc.uidoc = currDocUI
                Utils.initTrans(True)
                Utils.errorLog(failedlogString & vbCrLf & errlogString, "Processing Log", True, False, 0, Nothing, Nothing)
                Exit Function
            End If
        Next
        pf.Close()
        Utils.errorLog(failedlogString & vbCrLf & errlogString, "Processing Log", True, False, 0, Nothing, Nothing)
        parValFamUpdate = True
        MYactiveDoc.doc = currDoc
        MYactiveUIDoc.uidoc = currDocUI
        Utils.initTrans(True)
    End Function

End Class
