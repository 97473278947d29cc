' Reloads loadable families into the active Revit document from .rfa files. The files are found
' either by matching family names against a scanned library folder or by following an Excel
' control sheet, and the same matching can instead write out a new control sheet. Execute sets the
' shared app and doc fields and hands control to Main, which reopens a dialog after each action
' and routes every action through reloadFamilies. reloadFamilies builds a row string of
' "path{family[{swap]}" entries, then either returns it as a control array or passes it to
' loadFams inside one transaction. loadFams loads each file and retypes instances for swap rows,
' and its "{"/"}" delimited report is shown as a table.
Imports System.Windows
Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.Exceptions
Imports System.Windows.Forms

<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)>
Public Class reloadFamiliesClass
    Implements Autodesk.Revit.UI.IExternalCommand
    Public Shared doc As Document
    Public Shared commandData As ExternalCommandData
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    ''' <summary>
    ''' Ends each report or work-list row; several literals below hard-code "}" and "{" directly, so
    ''' changing these two fields alone would desync the strings those literals build from the ones
    ''' built with the fields.
    ''' </summary>
    Public Shared rowSplitChar As String = "}"
    ''' <summary>
    ''' Separates fields within a row, e.g. "c:\lib\door.rfa{Door" is a path followed by a family
    ''' name.
    ''' </summary>
    Public Shared fieldSplitChar As String = "{"
    ''' <summary>
    ''' When True, loadFams calls LoadFamilySymbol with the row's family field as the type name
    ''' instead of loading the whole family.
    ''' </summary>
    Public Shared cbTypes As Boolean
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        app = commandData.Application.Application
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()


        Main()
    End Function
    Public Sub Main()
        setActiveView(Nothing, Nothing)
        doc = MYactiveDoc.doc


        Dim myForm As New reloadFamiliesForm

        ' Each OK close runs exactly one action and shows its report, then the dialog reopens; any
        ' other dialog result ends the command.
        Do Until myForm.ShowDialog() <> System.Windows.Forms.DialogResult.OK
            Dim successString As String = ""

            ' The action is picked by whichever button held focus when the dialog closed.
            Select Case myForm.ActiveControl.Name
                Case myForm.cmdGenExcel.Name
                    Dim controlFile As String
                    Dim controlData(,) As String = Nothing
                    ' Runs the library-scan matching with genExcel set, so nothing is loaded;
                    ' controlData is filled ByRef with family-name and file-path columns in
                    ' control-sheet order.
                    successString = reloadFamilies(doc, myForm.tbDir.Text, , , , controlData, True, True)
                    ' The file browser starts in the folder of the current control-file text, with
                    ' its file name prefilled.
                    controlFile = browseForExcelFile(getFileNameOrPath(myForm.tbControlFile.Text, False, False), getFileNameOrPath(myForm.tbControlFile.Text, True, False), False, "Select file", False, False, False)
                    If controlFile IsNot Nothing Then
                        myForm.tbControlFile.Text = controlFile
                        If ExcelWrite(myForm.tbControlFile.Text, controlData, Nothing, True, False, False, Nothing, True, False, False, Nothing, False, False, ":") Then
                            ' Replaces the reloadFamilies result only when the sheet was written;
                            ' a cancelled browse keeps that result, which is Nothing when families
                            ' were found.
                            successString = "Created control file " & myWrap(myForm.tbControlFile.Text, """", False, False) & "}"
                        End If
                    End If
                Case myForm.cmdReloadExcel.Name
                    ' Uses the control sheet; the library folder is scanned only if some row names
                    ' a file without a path.
                    successString = reloadFamilies(doc, myForm.tbDir.Text, myForm.tbControlFile.Text, myForm.cbOverwrite.Checked, , , False, myForm.cbExistingOnly.Checked, True)


                Case myForm.cmdReloadLib.Name
                    ' No control file, so every loadable project family is matched by name against
                    ' the scanned folder.
                    successString = reloadFamilies(doc, myForm.tbDir.Text, , myForm.cbOverwrite.Checked, , , False, myForm.cbExistingOnly.Checked, True)
            End Select

            advancedErrorlogbox(successString, "Family Reload Result", "OK", fieldSplitChar, rowSplitChar, "File Path{Family{Load Result", False, Nothing, False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)

            transStop(True, False, False)
        Loop

    End Sub

    ''' <summary>
    ''' scannedFiles and controlVals are ByRef so a caller can pass a cached scan or control array,
    ''' and receive the generated array back when genExcel is True.
    ''' </summary>
    Public Shared Function reloadFamilies(localDoc As Document, loadFrom As String,
                             Optional ByVal excelControl As String = Nothing,
                             Optional ByVal OverWritePars As Boolean = False,
                             Optional ByRef scannedFiles() As IO.FileInfo = Nothing,
                             Optional ByRef controlVals(,) As String = Nothing,
                             Optional ByVal genExcel As Boolean = False,
                             Optional ByVal existingOnly As Boolean = True,
                             Optional ByVal recurseFolders As Boolean = True) As String
        Dim myCode As String = ""
        Dim myFamFile As String

        ' The sheet is read only when the caller has not already supplied rows; without a control
        ' file, the folder is scanned up front because the name-matching branch below needs it.
        If Not String.IsNullOrWhiteSpace(excelControl) AndAlso controlVals Is Nothing Then
            Dim readFailed As Boolean = False
            controlVals = CType(ExcelRead(excelControl, 0, 0, False, -1, "", False, readFailed, False, False, "Select Sheet"), String(,))
            If readFailed Then
                Return "Control File Read Failed"
            End If
            If controlVals Is Nothing Then
                Return "Excel Control File contains nothing or does not exist{" & excelControl & "}"
            End If
        ElseIf scannedFiles Is Nothing Then
            scannedFiles = getFiles(loadFrom, "*.rfa", recurseFolders, True, Nothing)
        End If

        myFamFile = ""

        ' Nothing, or an empty value with no control rows, selects matching project families
        ' against the library scan. Otherwise the control rows are used.
        If excelControl Is Nothing OrElse controlVals Is Nothing Then
            ' Each project family that chkLoadableFamily accepts is looked up as "<family
            ' name>.rfa" among the scanned files; unmatched families are silently left out.
            For Each fam As Family In getFamilies(localDoc, False)
                Dim scannedFile As IO.FileInfo
                Dim notEditableMessage As String = Nothing
                If chkLoadableFamily(fam, notEditableMessage) Then
                    If Not getWSIsEditable(fam.WorksetId, Nothing) Then
                        myCode = myCode & "FAILED: " & fam.Name & fieldSplitChar & "Family is not editable. Currently owned by " & getWSIsEditable(fam.WorksetId, Nothing) & rowSplitChar
                    Else
                        scannedFile = myGetFile(scannedFiles, fam.Name & ".rfa")
                        If scannedFile IsNot Nothing Then
                            ' The substring test on the accumulated list stops one library file
                            ' from being queued twice.
                            If Not myFamFile.Contains(scannedFile.FullName) Then
                                myFamFile = myFamFile & scannedFile.FullName & fieldSplitChar & fam.Name & rowSplitChar
                            End If
                        End If


                    End If
                End If
            Next fam

        Else
            Dim filedelimiters() As String = {"/", "\"}
            ' Column 0 holds the family name and column 1, when present, the file to load; a
            ' single-column sheet uses the family name as the file name.
            For i As Integer = 0 To controlVals.GetUpperBound(0)
                Dim famName As String = controlVals(i, 0)
                Dim specifiedFileName As String
                If controlVals.GetUpperBound(1) > 0 Then
                    specifiedFileName = controlVals(i, 1)
                Else
                    specifiedFileName = famName
                End If
                ' A blank file cell falls back to the family name, so a row with both cells blank
                ' is skipped.
                If String.IsNullOrWhiteSpace(specifiedFileName) Then specifiedFileName = famName
                If Not String.IsNullOrWhiteSpace(specifiedFileName) Then
                    specifiedFileName = specifiedFileName.ToLower
                    ' The extension is added only when ".rfa" appears nowhere in the lowercased
                    ' name, e.g. "door a" becomes "door a.rfa".
                    If Not specifiedFileName.Contains(".rfa") Then
                        specifiedFileName = specifiedFileName & ".rfa"
                    End If
                    ' A slash or backslash marks the entry as a full path that must exist;
                    ' otherwise it is looked up by name in the folder scan.
                    If myContainsValue(specifiedFileName, filedelimiters, False) Then
                        If IO.File.Exists(specifiedFileName) Then
                            Dim swapOrBlank As String = "{swap"
                            ' The row is tagged swap unless the file's pathless name equals the
                            ' family name ignoring case; e.g. family "Door A" with file
                            ' "c:\lib\door b.rfa" becomes "c:\lib\door b.rfa{Door A{swap}".
                            If myGetPathlessFileName(specifiedFileName, True).ToLower = famName.ToLower Then swapOrBlank = ""
                            If Not myFamFile.Contains(specifiedFileName) Then
                                myFamFile = myFamFile & specifiedFileName & fieldSplitChar & famName & swapOrBlank & rowSplitChar
                            End If
                        Else
                            myCode = myCode & "FAILED: Specified file does not exist{" & specifiedFileName & "}"
                        End If
                    Else
                        ' The folder is scanned lazily, at most once, the first time a row needs a
                        ' name lookup.
                        If scannedFiles Is Nothing Then scannedFiles = getFiles(loadFrom, "*.rfa", recurseFolders, True, Nothing)
                        Dim foundFile As IO.FileInfo = myGetFile(scannedFiles, specifiedFileName)
                        If foundFile IsNot Nothing Then
                            Dim swapOrBlank As String = "{swap"
                            If myGetPathlessFileName(foundFile.FullName, True).ToLower = famName.ToLower Then swapOrBlank = ""
                            If Not myFamFile.Contains(foundFile.FullName) Then
                                myFamFile = myFamFile & foundFile.FullName & fieldSplitChar & famName & swapOrBlank & rowSplitChar
                            End If
                        Else
                            myCode = myCode & "FAILED: Unable to find matching family{" & specifiedFileName & "{in location{" & loadFrom & "}"
                        End If
                    End If
                End If

            Next
        End If
        ' Closes a trailing failure message with a row terminator so the load results appended
        ' later start on a new row.
        If Not String.IsNullOrWhiteSpace(myCode) AndAlso myLastChar(myCode) <> "}" Then myCode = myCode & "}"
        ' The length test only checks that at least one file row was queued.
        If myFamFile.Length > 2 Then
            If Not genExcel Then
                ' All loads and swaps share one transaction, so they are committed together once
                ' loadFams returns, including when it returns early on abort.
                Using trans As New Autodesk.Revit.DB.Transaction(localDoc, "Update Fams")
                    trans.Start()
                    Dim loadResult As String = loadFams(localDoc, myFamFile, OverWritePars, False, existingOnly)
                    trans.Commit()
                    Return myCode & loadResult
                End Using
            End If
            ' Splits the work list and swaps its first two columns so column 0 is the family and
            ' column 1 the path, matching the layout the control-sheet branch reads back.
            Dim swappedVals(,) As String = stringToArray(myFamFile, False, "}", "{", -1, -1)
            For row As Integer = 0 To swappedVals.GetUpperBound(0)
                Dim tmp As String = swappedVals(row, 0)
                swappedVals(row, 0) = swappedVals(row, 1)
                swappedVals(row, 1) = tmp
            Next
            controlVals = swappedVals
            Return Nothing
        End If

        ' Reached only when no file row was queued; any failure rows are kept in front of the
        ' message.
        Return myCode & "No families found to reload}"
    End Function
    ''' <summary>
    ''' str is the reloadFamilies work list; the result is a report whose rows are path, family and
    ''' outcome, with extra rows for instance replacements and deletions.
    ''' </summary>
    Public Shared Function loadFams(localDoc As Document, str As String, Optional OverWritePars As Boolean = False, Optional fullReport As Boolean = False, Optional existingOnly As Boolean = True) As String
        Dim myFamilyType As FamilySymbol = Nothing
        Dim myFamily As Family = Nothing
        Dim myRet As String = ""
        If str.Length > 2 Then
            ' A trailing "}" yields an empty last element, which has fewer than two fields and is
            ' skipped by the field-count test.
            Dim myStr() As String = str.Split(CChar(rowSplitChar))
            Dim aform As ProgressForm
            aform = New ProgressForm
            Try
            aform.HelpButton = True
            aform.Show()
            aform.pBar.Minimum = 0
            aform.pBar.Maximum = myStr.GetUpperBound(0)
            aform.pBar.Step = 1
            aform.myBringToFront()


            For i As Integer = 0 To UBound(myStr)
                Dim myVals() As String = myStr(i).Split(CChar(fieldSplitChar))
                If UBound(myVals) >= 1 Then
                    myVals(0) = myVals(0).Trim
                    myVals(1) = myVals(1).Trim
                    aform.label.Text = myVals(0)
                    myFamily = Nothing

                    If IO.File.Exists(myVals(0)) Then
                        ' Looks up the row's family name in the project to choose between
                        ' skipping, loading, reloading and swapping.
                        Dim famexists As Family = getFamilybyName(myVals(1), Nothing)
                        If existingOnly AndAlso famexists Is Nothing Then
                            myRet = myRet & myVals(0) & fieldSplitChar & myVals(1) & fieldSplitChar & "Not loaded. Does not exist in project" & rowSplitChar
                            Continue For
                        Else
                            ' The leading "{" makes the outcome a third field; an existing family
                            ' loaded from a file whose pathless name differs from the family name
                            ' is reported as Swapped.
                            Dim reportStr As String = "{Loaded"
                            If famexists IsNot Nothing Then
                                reportStr = "{Reloaded"
                                If myGetPathlessFileName(myVals(0), True).ToLower <> myGetPathlessFileName(myVals(1), True).ToLower Then reportStr = "{Swapped"
                            End If

                            Dim res As Boolean
                            If OverWritePars Then
                                Dim fmOvrWrite As New ArFamilyLoadOptionsOverwritePars
                                If cbTypes Then
                                    res = localDoc.LoadFamilySymbol(myVals(0), myVals(1), fmOvrWrite, myFamilyType)
                                Else
                                    res = localDoc.LoadFamily(myVals(0), fmOvrWrite, myFamily)
                                End If
                            Else
                                Dim fmNoOvrWrite As New ArFamilyLoadOptionsNoOverwrite
                                If cbTypes Then
                                    res = localDoc.LoadFamilySymbol(myVals(0), myVals(1), fmNoOvrWrite, myFamilyType)
                                Else
                                    res = localDoc.LoadFamily(myVals(0), fmNoOvrWrite, myFamily)
                                End If
                            End If
                            ' The bar advances only for rows that reached a load call, so skipped
                            ' rows leave it short of Maximum.
                            aform.pBar.PerformStep()
                            ' When the load call gave back no Family, the family named after the
                            ' file is looked up so the swap step below still has the newly loaded
                            ' family.
                            If myFamily Is Nothing Then myFamily = getFamilybyName(myGetPathlessFileName(myVals(0), True), Nothing)
                            If res Then
                                myRet = myRet & myVals(0) & fieldSplitChar & myVals(1) & reportStr & rowSplitChar
                            Else
                                myRet = myRet & myVals(0) & fieldSplitChar & myVals(1) & fieldSplitChar & "Not loaded" & rowSplitChar
                            End If
                        End If
                    Else
                        myRet = myRet & myVals(0) & fieldSplitChar & myVals(1) & fieldSplitChar & "File no longer exists" & rowSplitChar
                    End If
                    ' Swapping needs the swap tag from the work list and a resolved new family; it
                    ' moves every placed instance of the old family onto the same-named type of
                    ' the new one.
                    If myVals.GetUpperBound(0) = 2 AndAlso myVals(2) = "swap" AndAlso myFamily IsNot Nothing Then
                        Dim famExists As Family = getFamilybyName(myVals(1), Nothing)
                        Dim allReplaced As Boolean = True
                        If famExists IsNot Nothing Then
                            For Each symbolId As ElementId In famExists.GetFamilySymbolIds
                                Dim fm As FamilySymbol = CType(myGetElement(symbolId, localDoc), FamilySymbol)
                                Dim myFIs As List(Of FamilyInstance) = getFamilyInstancesOfFamilyType(fm, localDoc)
                                Dim replaceList As New List(Of KeyValuePair(Of ElementId, ElementId))   'this is to stop enumeration change by viewtyp changes
                                If myFIs IsNot Nothing AndAlso myFIs.Count > 0 Then
                                    For Each fi As FamilyInstance In myFIs
                                        ' Matching uses the instance's Name against the new
                                        ' family's type names, so types missing from the new
                                        ' family leave their instances unchanged.
                                        Dim famTyps As FamilySymbol = myGetFamilySymbolofName(myFamily, fi.Name)
                                        If famTyps IsNot Nothing Then
                                            Dim newItem As New KeyValuePair(Of ElementId, ElementId)(fi.Id, famTyps.Id)
                                            replaceList.Add(newItem)
                                            myRet = myRet & "Replaced family instance{" & myGetFamilyName(fi, "NotSet", False) & ":" & fi.Name & "{" & famTyps.FamilyName & ":" & famTyps.Name & "}"
                                        Else
                                            myRet = myRet & "No matching Type found in family{" & myFamily.Name & "}"
                                            allReplaced = False
                                        End If

                                    Next
                                End If
                                ' Type changes are applied only after all instances of this type
                                ' have been collected.
                                If replaceList.Count > 0 Then
                                    For i2 As Integer = 0 To replaceList.Count - 1
                                        Dim fi As FamilyInstance = CType(myGetElement(replaceList.ElementAt(i2).Key, Nothing), FamilyInstance)
                                        Try
                                            ' A failed type change is reported and blocks deletion
                                            ' of the old family, but the remaining instances are
                                            ' still tried.
                                            fi.ChangeTypeId(replaceList.ElementAt(i2).Value)
                                        Catch ex As Exception
                                            myRet = myRet & "FAILED change of type{" & ex.Message & "}"
                                            allReplaced = False
                                        End Try
                                    Next
                                ElseIf fullReport Then
                                    myRet = myRet & "Nothing to update for{" & fm.FamilyName & "{" & fm.Name & "}"
                                End If
                            Next

                        Else
                            myRet = myRet & "Family not in project{" & myVals(1) & "}"
                        End If
                        ' The old family is deleted only when every instance was moved and the
                        ' lowercased file path does not contain the old family name plus ".rfa".
                        If famExists IsNot Nothing AndAlso allReplaced AndAlso Not myVals(0).ToLower.Contains(myVals(1) & ".rfa") Then
                            Try
                                Dim deletedName As String = famExists.Name
                                localDoc.Delete(famExists.Id)
                                myRet = myRet & "Deleted swapped family from project{" & deletedName & "}"
                            Catch ex As Exception
                                myRet = myRet & "FAILED deletion for{" & famExists.Name & "}"
                            End Try

                        End If

                    End If
                    ' Pumping messages lets the progress form handle clicks during the loop; when
                    ' Abort is set, it is cleared and the partial report is returned.
                    System.Windows.Forms.Application.DoEvents()
                    If Abort Then
                        Abort = False
                        aform.Hide()
                        Return myRet
                    End If
                End If
            Next
            aform.Hide()
            Finally
                aform.Dispose()
            End Try
        End If

        Return myRet
    End Function
    ''' <summary>
    ''' In-place families are rejected without a message; a family on a non-editable workset appends
    ''' a report row to retMess and is rejected too.
    ''' </summary>
    Public Shared Function chkLoadableFamily(fam As Family, Optional ByRef retMess As String = Nothing) As Boolean
        If fam.IsInPlace Then Return False
        If getWSIsEditable(fam.WorksetId, Nothing) Then
            Return True
        Else
            retMess = retMess & "Family " & fam.Name & " is currently not editable. Current owner is " & getWSIsEditable(fam.WorksetId, Nothing) & rowSplitChar
            Return False
        End If
    End Function

End Class
