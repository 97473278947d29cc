' Scans a Revit model for health measures (groups, warnings, imports, views, in-place families,
' rooms, model lines, category and element overrides, type marks and exported family file sizes)
' and shows the results as coloured bars and a summary grid in a dialog. Execute fills the shared
' document fields and calls main, which either reloads a saved scan for the same file or reads the
' settings spreadsheet into calcMethods and runs each gatherer under a progress form. Each
' gatherer fills one myValMax, looks up its calcMethod by label and returns early when that method
' is disabled, and main appends the result to the shared data list. Results are also packed into a
' string of rows ended by "}" with fields split by "{", shown in the grid or returned to a batch
' caller. While the dialog returns Yes, single gatherers are rerun in place; on close the data and
' the file path are saved for the next run's reload offer.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Color = System.Drawing.Color

<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class healthCheck
    Implements Autodesk.Revit.UI.IExternalCommand
    ''' <summary>
    ''' Shared state links Execute, main, the list and open helpers and drawBars, so every one of
    ''' these fields holds only the most recent scan.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' Delimiter pair of the summary format used in this file: "{" separates fields inside a row
    ''' and "}" ends a row.
    ''' </summary>
    Public Shared splitChar As String = "{"
    Public Shared rowSplit As String = "}"
    ''' <summary>
    ''' Set by main so drawBars and the dialog's controls can be reached from shared code while the
    ''' dialog is open.
    ''' </summary>
    Public Shared sharedDia As healthCheckForm
    ''' <summary>
    ''' One myValMax per gatherer, in scan order; getindexof and getDataVal find entries by their
    ''' Label.
    ''' </summary>
    Public Shared data As New List(Of myValMax)
    Public Shared summary As String = ""
    ''' <summary>
    ''' Counted once per scan in main and reused by getModelLines as its total.
    ''' </summary>
    Public Shared allElementsCnt As Long
    ''' <summary>
    ''' Filled from the settings spreadsheet or from a reloaded scan; getCalcMethod appends disabled
    ''' placeholders for labels that have no row.
    ''' </summary>
    Public Shared calcMethods As New List(Of calcMethod)
    ''' <summary>
    ''' Created by copying the sample workbook from the same Command.arData folder the first time it
    ''' is missing.
    ''' </summary>
    Public Shared ConfigFile As String = Command.arData & "HealthCheckSettings.xlsx"
    Public Shared revitLocation As New System.Drawing.Point(0, 0)
    ''' <summary>
    ''' Obtained with argument 10 instead of 0 and used only for the nested per-view progress forms.
    ''' </summary>
    Public Shared revitLocation2 As New System.Drawing.Point(0, 0)

    ''' <summary>
    ''' Interactive entry point: the shared fields and myDocInit must run before main, which reads
    ''' MYactiveDoc and the stored locations.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        Dim doc = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        revitLocation = getRevitTopLeftLocation(0, True)
        revitLocation2 = getRevitTopLeftLocation(10, True)
        main()
        ' Runs after main whatever main returned, so the command always ends with transStop.
        transStop(True, False, False)
        ' Needed because an abort jumps from inside the gathering block to finishScan, past the
        ' line in main that sets batchMode back to False.
        Command.batchMode = False
        ' main's "Failed" and "Aborted" results are not passed on; the command reports success in
        ' every case.
        Execute = Result.Succeeded
    End Function

    ''' <summary>
    ''' With reportOnly False this is the interactive scan and returns Nothing, "Failed" or
    ''' "Aborted"; with reportOnly True it returns the summary string before any dialog is shown and
    ''' saves nothing.
    ''' </summary>
    Public Shared Function main(Optional doc As Document = Nothing, Optional reportOnly As Boolean = False, Optional incWarnings As Boolean = False, Optional famExport As healthCheckMulti.FamilyExport = healthCheckMulti.FamilyExport.Undefined, Optional rootFolder As String = Nothing) As String
        ' Only the element count, the saved path and the file checks use doc; the gatherers and
        ' summary helpers below are passed MYactiveDoc.doc.
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim dia As New healthCheckForm
        sharedDia = dia

        allElementsCnt = getAllElementIDS(doc, False).Count

        Dim validationClosed As Boolean = False

        ' The reload offer is made only in interactive runs, and only when the stored "File" value
        ' equals this document's path.
        If reportOnly = False Then
            Dim lastFile As String = ""
            getSetStrVar("HealthCheck", lastFile, "File", False, "", False, Nothing)
            If lastFile.Equals(doc.PathName) Then
                ' The same variable is reused to read the serialised scan stored under "valSave"
                ' at the end of a previous interactive run.
                getSetStrVar("HealthCheck", lastFile, "valSave", False, "", False, Nothing)
                If Not String.IsNullOrEmpty(lastFile) Then
                    Dim dat As New myValMax
                    If vbYes = MsgBox("Reload last scan?", vbYesNo) Then
                        ' Parses the string written by listToString at the end of main, replacing
                        ' the current data list.
                        data = dat.toMyValMaxList(lastFile)
                        ' Each reloaded entry's calcMethod is appended to calcMethods, which is
                        ' not cleared here, so getCalcMethod finds the reloaded settings.
                        For Each dat In data 'add populated data to cals method
                            calcMethods.Add(dat.CalcMethod)
                        Next

                        ' Skips both reading the settings file and every gatherer; reloaded data
                        ' go straight to the summary and dialog.
                        validationClosed = True
                    End If
                End If
            End If
        End If

        Dim ConfigData As String(,) = Nothing


        If validationClosed = False Then

            ' A copy failure ends the run with "Failed" before anything is scanned.
            If System.IO.File.Exists(ConfigFile) = False Then
                Try
                    System.IO.File.Copy(Command.arData & "sampleHealthCheckSettings.xlsx",
                                        ConfigFile)
                Catch ex As Exception
                    MsgBox("Unable to copy sample settings file to " & ConfigFile &
                           myRepeat(vbNewLine, 2) &
                           "Please copy the sample file to " & ConfigFile)
                    Return "Failed"
                End Try


            End If


            ' Settings are reread every interactive run, but in report mode only when none are
            ' loaded yet, so a batch over several documents asks for the configuration once and
            ' reuses it.
            If System.IO.File.Exists(ConfigFile) AndAlso
            Not (reportOnly = True And calcMethods.Count > 0) Then
                calcMethods.Clear()

                Dim cancelled As Boolean = False
                ' The user picks a sheet of the workbook; cancelling returns "Failed" with
                ' calcMethods already cleared.
                ConfigData = ExcelRead(ConfigFile, 0, 0, False, -1, "", False, cancelled, False, True,
                                       "Select Configuration to use")

                If cancelled Then Return "Failed"


                Dim enabledIndex As Integer = 0
                ' Row 0 is the header, so data rows start at 1; rows with a blank first column are
                ' ignored.
                For i As Integer = 1 To ConfigData.GetUpperBound(0)
                    If Not String.IsNullOrWhiteSpace(ConfigData(i, 0)) Then
                        'If test for warnings and Revit Version > 2017 (ie 2018 and after)
                        If Command.RevitVersion <= 17 AndAlso ConfigData(i, 0).ToLower.Contains("warn") Then
                            ' Shown once per matching row, and that row is dropped from
                            ' calcMethods, so its gatherer later gets a disabled placeholder.
                            MsgBox("Warnings are not supported in 2017 and earlier. Warning health check ignored")
                            Continue For
                        End If
                        ' Columns 0 to 5 map in order to group label, percent maximum, calculation
                        ' set, calculation value, bar min/max value and comment.
                        Dim meth As New calcMethod With {.Group = ConfigData(i, 0),
                                               .CalcPercentMaximum = ConfigData(i, 1),
                                               .CalcSet = ConfigData(i, 2),
                                               .CalcValue = ConfigData(i, 3),
                                               .BarMinMaxVal = ConfigData(i, 4),
                                               .Comment = ConfigData(i, 5)}
                        ' Disabled rows are not stored, and Index counts enabled rows only, so
                        ' indexes run 0, 1, 2 without gaps.
                        If meth.isDisabled = False Then
                            meth.Index = enabledIndex
                            enabledIndex += 1
                            ' Columns 6 to 8 are optional; GetUpperBound(1) >= 6 means the sheet
                            ' has at least seven columns.
                            If ConfigData.GetUpperBound(1) >= 6 Then meth.FileSize = ConfigData(i, 6)
                            If ConfigData.GetUpperBound(1) >= 7 Then meth.LibraryFolder = ConfigData(i, 7)
                            If ConfigData.GetUpperBound(1) >= 8 Then meth.FamilyExcluderRule = ConfigData(i, 8)


                            ' A rule with no double-quote character needs confirmation; answering
                            ' No ends main with "Aborted", leaving calcMethods holding only the
                            ' rows added so far.
                            If Not String.IsNullOrWhiteSpace(meth.FamilyExcluderRule) AndAlso
                               Not meth.FamilyExcluderRule.Contains(ControlChars.Quote) Then
                                If vbYes <> MsgBox("Family Excluder Rule " & myRepeat(vbNewLine, 2) &
                                           meth.FamilyExcluderRule & myRepeat(vbNewLine, 2) &
                                           "does not contain a QUOTED value." & vbNewLine &
                                           "This can cause FALSE positives. Is this what you wanted? ",
                                           vbYesNo) Then
                                    MsgBox(
                                        "Please edit the HealthCheckSettings file and correct by using Quotes around the Value")
                                    Return "Aborted"
                                End If
                            End If
                            calcMethods.Add(meth)
                        End If
                    End If
                Next


            End If

        End If

        ' Each row is label{value}; with 1200 elements the string starts
        ' "File{path}Elements{1200}".
        summary = "File{" & getFullRevitProjectPath(doc) & "}"
        summary = summary & "Elements{" & allElementsCnt & "}"
        summary = summary & "Element Types{" & getAllElements(doc, False, True).Count & "}"
        ' These helpers add a header row ending in "}" followed by rows starting with "{", so
        ' their detail rows have an empty first column.
        summary += GetRevitLinks(MYactiveDoc.doc)
        summary += Getworksets(MYactiveDoc.doc)
        summary += GetDesignOptions(MYactiveDoc.doc)

        ' Stays True for the whole gathering block and is reset at the end of it.
        Command.batchMode = True
        If validationClosed = False Then
            ' Maximum 11 equals the eleven myPerformStep calls made between the first and the last
            ' gatherer.
            Using pdialog2 As New ProgressForm
                pdialog2.Text = "Gathering Information"
                pdialog2.HelpButton = True
                pdialog2.Show()
                pdialog2.pBar.Minimum = 0
                pdialog2.pBar.Maximum = 11
                pdialog2.pBar.Step = 1

                pdialog2.myBringToFront

                pdialog2.label.Text = "Gathering GROUPS Information"
                pdialog2.Location = revitLocation
                Windows.Forms.Application.DoEvents()

                Dim val As New myValMax
                ' Cleared before gathering so the entries always appear in the fixed order below.
                data.Clear()
                val = New myValMax
                getgroups(val, MYactiveDoc.doc)
                data.Add(val)

                pdialog2.label.Text = "Gathering Warning"
                pdialog2.pBar.myPerformStep()

                Windows.Forms.Application.DoEvents()
                ' The progress form's events are processed just before each check, so Abort can be
                ' set between gatherers; the jump leaves the Using block and skips display and
                ' saving, and data keeps only the entries added so far.
                If Abort Then GoTo finishScan
                val = New myValMax
                getWarnings(val, MYactiveDoc.doc)
                data.Add(val)

                pdialog2.label.Text = "Gathering Imports"
                pdialog2.pBar.myPerformStep()

                Windows.Forms.Application.DoEvents()
                If Abort Then GoTo finishScan
                val = New myValMax
                getImports(val, MYactiveDoc.doc)
                data.Add(val)

                pdialog2.label.Text = "Gathering Views"
                pdialog2.pBar.myPerformStep()

                Windows.Forms.Application.DoEvents()
                If Abort Then GoTo finishScan
                val = New myValMax
                getViews(val, MYactiveDoc.doc)
                data.Add(val)

                pdialog2.label.Text = "Gathering Views"
                pdialog2.pBar.myPerformStep()

                Windows.Forms.Application.DoEvents()
                If Abort Then GoTo finishScan
                val = New myValMax
                getViewsNoTemplate(val, MYactiveDoc.doc)
                data.Add(val)

                pdialog2.label.Text = "Gathering InPlace Families"
                pdialog2.pBar.myPerformStep()

                Windows.Forms.Application.DoEvents()
                If Abort Then GoTo finishScan
                val = New myValMax
                getInplaceFamilies(val, MYactiveDoc.doc)
                data.Add(val)

                pdialog2.label.Text = "Gathering Unplaced Rooms"
                pdialog2.pBar.myPerformStep()

                Windows.Forms.Application.DoEvents()
                If Abort Then GoTo finishScan
                val = New myValMax
                getRooms(val, MYactiveDoc.doc)
                data.Add(val)

                pdialog2.label.Text = "Gathering Model Lines"
                pdialog2.pBar.myPerformStep()

                Windows.Forms.Application.DoEvents()
                If Abort Then GoTo finishScan
                val = New myValMax
                getModelLines(val, MYactiveDoc.doc)
                data.Add(val)

                pdialog2.label.Text = "Gathering Overridden Categories"
                pdialog2.pBar.myPerformStep()

                Windows.Forms.Application.DoEvents()
                If Abort Then GoTo finishScan
                val = New myValMax
                ' The outer form is passed so the nested per-view form can prefix its text with
                ' the current gathering label.
                getOverriddenCategories(val, MYactiveDoc.doc, pdialog2)
                data.Add(val)

                pdialog2.label.Text = "Gathering Overriden Elements"
                pdialog2.pBar.myPerformStep()

                Windows.Forms.Application.DoEvents()
                If Abort Then GoTo finishScan
                val = New myValMax
                getAllOverriddenElements(val, MYactiveDoc.doc, pdialog2)
                data.Add(val)

                pdialog2.label.Text = "Gathering Type Marks"
                pdialog2.pBar.myPerformStep()

                Windows.Forms.Application.DoEvents()
                If Abort Then GoTo finishScan
                val = New myValMax
                getNoTypeMarks(val, MYactiveDoc.doc)
                data.Add(val)
                val.setVals()

                pdialog2.label.Text = "Gathering Families"
                pdialog2.pBar.myPerformStep()

                Windows.Forms.Application.DoEvents()
                If Abort Then GoTo finishScan

                ' Interactive scans always export every family beside the project; report mode
                ' uses the caller's export mode and folder, and NoFamilies leaves data without any
                ' "Families" entry.
                If reportOnly = False Then
                    val = New myValMax
                    getFamilies(val, MYactiveDoc.doc, healthCheckMulti.FamilyExport.ExportAll, getFullRevitProjectPath(Nothing))
                    data.Add(val)
                Else
                    If famExport <> healthCheckMulti.FamilyExport.NoFamilies Then
                        val = New myValMax
                        getFamilies(val, MYactiveDoc.doc, famExport, rootFolder)
                        data.Add(val)
                    End If
                End If

            End Using
        End If
        Command.batchMode = False

        ' Every entry, including reloaded ones, is recomputed and positioned on the dialog, and
        ' only enabled entries add a row to the summary.
        For i As Integer = 0 To data.Count - 1
            Dim val = data.ElementAt(i)
            val.setVals()
            val.setLocations(dia)
            If val.isDisabled = False Then
                summary = summary & val.SummaryVal
            End If
        Next
        If incWarnings Then
            ' listWarnings in noDisplay mode prefixes each row with " -- Warning{" so warnings
            ' fill the same columns as the other rows.
            summary = summary & listWarnings(Nothing, True)
        End If

        ' Report mode returns the raw string, still ending in "}".
        If reportOnly Then Return summary

        ' The last row terminator is removed before the string is split into rows on "}" and
        ' columns on "{".
        summary = trimEnd(summary, "}")
        Dim lstData(,) = stringToArray(summary, False, "}", "{", -1, -1)


        ' Five column headers for the grid, split on "{".
        Dim col As String() = stringToSingleArray("Category{Total Items{Issue Items{Min Bar End Val{Colour",
                                               "{")
        dataGridViewStuffer(lstData, dia.dgSummary, False, 64,
                            False, col, True, False, False, False, Nothing, False)


        Dim resu = dia.ShowDialog()

        Dim resp = dia.ActiveControl
        ' A Yes result means one of the dialog's buttons asked for follow-up work, identified by
        ' the name of the control that was active when the dialog closed; any other result ends
        ' the loop and saves the scan.
        While resu = Windows.Forms.DialogResult.Yes
            Select Case resp.Name
                Case dia.cmdGroups.Name
                    ' Groups, TypeMark, Views and Rooms are rerun into a fresh myValMax inserted
                    ' at the same index, keeping the bar order.
                    Dim indexVal As Integer = getindexof(data, "Groups")
                    If indexVal > -1 Then
                        data.RemoveAt(indexVal)
                        Dim val As New myValMax With {.Label = "Groups"}

                        getgroups(val, MYactiveDoc.doc)
                        data.Insert(indexVal, val)
                    End If

                Case dia.cmdImports.Name, dia.cmdModel.Name
                    ' Imports, Model and Families close the dialog and return Nothing without
                    ' saving the scan.
                    dia.Dispose()
                    Exit Function

                Case dia.cmdTypeMark.Name
                    Dim indexVal As Integer = getindexof(data, "TypeMark")
                    If indexVal > -1 Then
                        data.RemoveAt(indexVal)
                        Dim val As New myValMax With {.Label = "TypeMark"}

                        getNoTypeMarks(val, MYactiveDoc.doc)
                        data.Insert(indexVal, val)
                    End If


                Case dia.cmdViews.Name
                    Dim indexVal As Integer = getindexof(data, "Views")
                    If indexVal > -1 Then
                        data.RemoveAt(indexVal)
                        Dim val As New myValMax With {.Label = "Views"}

                        getViews(val, MYactiveDoc.doc)
                        data.Insert(indexVal, val)
                    End If

                Case dia.cmdRooms.Name
                    Dim indexVal As Integer = getindexof(data, "Rooms")
                    If indexVal > -1 Then
                        data.RemoveAt(indexVal)
                        Dim val As New myValMax With {.Label = "Rooms"}

                        getRooms(val, MYactiveDoc.doc)
                        data.Insert(indexVal, val)
                    End If

                Case dia.cmdFamilies.Name
                    dia.Dispose()
                    Exit Function

            End Select
            ' The same dialog instance is shown again; its bars are repainted from the refreshed
            ' data list.
            resu = dia.ShowDialog
            resp = dia.ActiveControl

        End While
        dia.Dispose()


        ' The scan and the document path are stored as a pair; the next interactive run compares
        ' the stored path before offering to reload the scan.
        Dim mfin As New myValMax
        Dim savestr As String = mfin.listToString(data)
        getSetStrVar("HealthCheck", savestr, "valSave", True, "", False, Nothing)

        savestr = doc.PathName
        getSetStrVar("HealthCheck", savestr, "File", True, "", False, Nothing)
' Reached after a normal run or an abort; clearing Abort lets the next scan start without stopping
' at once.
finishScan:
        Abort = False


        Return Nothing
    End Function

    ''' <summary>
    ''' Requires a "Families" entry in data, which exists only when families were gathered.
    ''' </summary>
    Public Shared Function openFamiliesFolder()
        ArExplorer(getDataVal(data, "Families").ExportFolder)
    End Function

    ''' <summary>
    ''' The name is reduced to a bare file name and looked for in the last export folder; only an
    ''' existing file is opened and activated.
    ''' </summary>
    Public Shared Function openFamily(famName As String)
        famName = myGetPathlessFileName(famName)
        Dim fold = getDataVal(data, "Families").ExportFolder
        If System.IO.File.Exists(fold & "\" & famName) Then
            Dim appUI As UIApplication = New UIApplication(MYactiveApp.app)
            appUI.OpenAndActivateDocument(fold & "\" & famName)
        Else
            MsgBox("Sorry - I am unable to work out what you are trying to do.")
        End If
    End Function

    ''' <summary>
    ''' Exports families to a folder and counts files whose size in KB reaches the configured
    ''' FileSize limit.
    ''' </summary>
    Public Shared Sub getFamilies(ByRef mv As myValMax, doc As Document,
                                  Optional famexport As healthCheckMulti.FamilyExport = healthCheckMulti.FamilyExport.ExportAll,
                                  Optional rootFolder As String = Nothing)
        mv.Label = "Families"
        mv.CalcMethod = getCalcMethod(calcMethods, mv.Label)
        If mv.CalcMethod.isDisabled Then Exit Sub
        Dim saveFolder As String = ""
        If famexport <> healthCheckMulti.FamilyExport.NoFamilies Then
            If famexport = healthCheckMulti.FamilyExport.ExportOnce Then
                ' ExportOnce puts every document's families in one HealthCheckFamilies folder
                ' under rootFolder.
                saveFolder = addSlashtoFolder(rootFolder) & "HealthCheckFamilies"


                mv.ExportFolder = saveFolder 'assumes families saved to same place.

                If Not System.IO.Directory.Exists(saveFolder) Then

                    Try
                        System.IO.Directory.CreateDirectory(saveFolder)
                    Catch ex As Exception
                        MsgBox("Unable to create directory " & vbNewLine & saveFolder &
                               vbNewLine & "for saving families" & vbNewLine & "Saving of families aborted.")
                        mv.ExtendedSummary = "Unable to create{" & saveFolder & "}"
                        Exit Sub
                    End Try
                End If

                ' The library folder and excluder rule come from the Families row of the settings
                ' file.
                FamilyReloader.saveFamilies(saveFolder, False, False, False, True, Nothing, True, mv.CalcMethod.LibraryFolder, mv.CalcMethod.FamilyExcluderRule)
            ElseIf famexport = healthCheckMulti.FamilyExport.ExportAll Then
                Dim docName As String = getFullRevitProjectPath(doc)
                ' ExportAll builds a folder from two parts of the project path returned by
                ' getFileNameOrPath, followed by "-HealthCheckFamilies".
                saveFolder = getFileNameOrPath(docName, True, False) & getFileNameOrPath(docName, False, True) & "-HealthCheckFamilies"

                mv.ExportFolder = saveFolder

                If Not System.IO.Directory.Exists(saveFolder) Then

                    Try
                        System.IO.Directory.CreateDirectory(saveFolder)
                    Catch ex As Exception
                        MsgBox("Unable to create directory " & vbNewLine & saveFolder &
                               vbNewLine & "for saving families" & vbNewLine & "Saving of families aborted.")
                        mv.ExtendedSummary = "Unable to create{" & saveFolder & "}"
                        Exit Sub
                    End Try
                End If

                FamilyReloader.saveFamilies(saveFolder, False, False, False, True, Nothing, True, mv.CalcMethod.LibraryFolder, mv.CalcMethod.FamilyExcluderRule)
            End If

        End If

        ' With NoFamilies saveFolder is still empty, Directory.Exists returns False for it, and
        ' the entry records "Not Found{}" without scanning.
        If Not System.IO.Directory.Exists(saveFolder) Then
            mv.ExtendedSummary = "Not Found{" & saveFolder & "}"
            Exit Sub
        End If


        Dim files = getFiles(saveFolder, "*.*", False, True, Nothing)
        Dim extSum As String = ""

        Dim famDic As New SortedList(Of String, System.IO.FileInfo)
        For Each fam In files
            ' Keys put the size first, zero-padded to ten digits, so the sorted list orders files
            ' by size: a 2048-byte Door.rfa becomes "0000002048Door.rfa".
            famDic.Add(fam.Length.ToString.PadLeft(10, "0"c) & fam.Name, fam)
        Next

        ' The total is the number of files in the folder, not the number of families in the model.
        mv.TotalCategoryItemsCount = files.Count

        mv.issueIDs.Clear()
        For Each fam In files
            ' 0.00097656 is close to 1/1024 and CInt rounds: 1,536,000 bytes gives 1499.996,
            ' stored as "1500".
            Dim sX As String = CStr(CInt(fam.Length * 0.00097656)) 'how many KB

            Dim limitKB As Double
            Dim exceeded As Boolean
            ' A numeric limit is compared as a number. If the setting does not parse, no
            ' file is counted as exceeding it.
            If Double.TryParse(mv.CalcMethod.FileSize, limitKB) Then
                ' Uses >=, so a file exactly at the limit counts as an issue.
                exceeded = CInt(sX) >= limitKB
            Else
                exceeded = False
            End If

            If exceeded Then
                mv.IssueItemsCount += 1
                ' The file counts as an issue whether or not a family of that name is found; only
                ' found families add an ID and an extended-summary row.
                Dim ofam As Family = getFamilybyName(myGetPathlessFileName(fam.Name, True),
                                                     Nothing)


                If ofam IsNot Nothing Then
                    mv.issueIDs.Add(ofam.Id)
                    ' Each row has the form "Family Size Exceeded{name{1500 KB}".
                    extSum = extSum & "Family Size Exceeded{" & fam.Name & "{" & sX & " KB}"

                End If
            End If
        Next
        mv.ExtendedSummary = extSum


    End Sub

    ''' <summary>
    ''' The user picks from the given IDs, and each chosen view is opened in turn; nothing happens
    ''' when none are chosen.
    ''' </summary>
    Public Shared Sub openViews(vIDs As List(Of ElementId))

        Dim finalViews = selectViews(vIDs, "Select views to open", "Select", False, Nothing, False, Nothing, "default", True)


        If Not finalViews Is Nothing AndAlso finalViews.Count > 0 Then
            For Each vw In finalViews
                openView(vw.Id, Nothing, "", False)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Opens the issue IDs of the entry with this label as views, which suits entries whose issue
    ''' IDs are view IDs, then optionally runs an element or category follow-up.
    ''' </summary>
    Public Shared Sub openIDsofData(Label As String, Optional selectEle As Boolean = False, Optional listCats As Boolean = False)
        Dim mv = getDataVal(data, Label)
        If mv IsNot Nothing Then
            ' A disabled entry exits before the selectEle and listCats follow-ups as well.
            If mv.CalcMethod.isDisabled Then
                MsgBox("Data is unavailable. Scan was disabled")
                Exit Sub
            End If
            If mv.issueIDs IsNot Nothing AndAlso mv.issueIDs.Count > 0 Then
                openViews(mv.issueIDs)
            Else
                MsgBox("No views were found during the scan")
            End If
        Else
            MsgBox("Item " & Label & " Not found.")
        End If

        If selectEle = True Then
            getOverriddenElements.main()
        ElseIf listCats = True Then
            listOverriddenCats()
        End If

    End Sub

    ''' <summary>
    ''' Only types that carry a Type Mark parameter count toward the total; the issue count is those
    ''' whose value is empty or whitespace.
    ''' </summary>
    Public Shared Sub getNoTypeMarks(ByRef mv As myValMax, doc As Document)
        mv.Label = "TypeMark"
        mv.CalcMethod = getCalcMethod(calcMethods, mv.Label)
        If mv.CalcMethod.isDisabled Then Exit Sub
        Dim mCount As Integer = 0
        Dim mTot As Integer = 0
        Dim allTypes = getAllElements(doc, , True)
        For Each eType As ElementType In allTypes
            Dim p = eType.Parameter(BuiltInParameter.ALL_MODEL_TYPE_MARK)
            If p IsNot Nothing Then
                ' allIDs keeps every counted type so listTypeMarks can list them without
                ' rescanning.
                mv.allIDs.Add(eType.Id)
                mTot += 1

                If String.IsNullOrWhiteSpace(p.AsString) Then
                    mCount += 1
                    mv.issueIDs.Add(eType.Id)
                End If
            End If
        Next

        mv.IssueItemsCount = mCount
        mv.TotalCategoryItemsCount = mTot

    End Sub

    ''' <summary>
    ''' Lists every type with a Type Mark parameter in a spreadsheet, sorted by category, family and
    ''' type name, and can import edited values back.
    ''' </summary>
    Public Shared Sub listTypeMarks(Optional Label As String = "TypeMark")
        Dim mv As myValMax = getDataVal(data, Label)
        Dim colT As String() = stringToSingleArray(
            "UniqueID{Category{Family{Name{Type Mark",
            "{")

        Dim dic As New SortedList(Of String, String)
        Dim resu As String = ""
        ' A reloaded scan may have no allIDs, so the types are gathered again on the same entry.
        If mv.allIDs Is Nothing OrElse mv.allIDs.Count = 0 Then
            getNoTypeMarks(mv, MYactiveDoc.doc)
        End If
        For Each Ty As ElementType In mv.allIDs.Select(Function(x) myGetElement(x))
            Dim p = Ty.Parameter(BuiltInParameter.ALL_MODEL_TYPE_MARK)
            Dim pval As String = ""


            If p IsNot Nothing Then pval = p.AsString
            resu = Ty.UniqueId.ToString & "{" &
                                  Ty.Category.Name & "{" &
                                  Ty.FamilyName & "{" &
                                  Ty.Name & "{" &
                                  pval & "}"

            ' The sorted list's key orders rows by category, then family, then type name.
            dic.Add(Ty.Category.Name & Ty.FamilyName & Ty.Name, resu)

        Next

        resu = ""
        For Each ent In dic.Values
            resu = resu & ent
        Next
        If Not String.IsNullOrEmpty(resu) Then


            Dim strarray(,) = stringToArray(resu)

            ' Writes to a fixed file name in Command.arSaveTo, replacing the previous listing.
            Dim spstr As String = Command.arSaveTo & "EmptyTypes.xlsx"

            ExcelWrite(spstr, strarray, colT, True,
                       ,,,, True)
            openFileInDefApp(spstr)

            ' The import runs inside one transaction named "Update Type Marks".
            If MsgBoxResult.Yes = MsgBox("Import file And values?", MsgBoxStyle.YesNo) Then
                transStart("Update Type Marks")
                ImportExportAnything.importMulti(False, , , spstr)
                transStop(True, False, False)
            End If
        Else
            MsgBox("No types found without a Type Mark. Impressive!")
        End If
    End Sub

    ''' <summary>
    ''' Counts, per view not governed by a template, the categories that allow visibility control
    ''' and those whose overrides differ from a default OverrideGraphicSettings; views with any
    ''' difference become issue IDs.
    ''' </summary>
    Public Shared Sub getOverriddenCategories(ByRef mv As myValMax, doc As Document, refPdialog As ProgressForm)
        mv.Label = "CatOver"
        mv.CalcMethod = getCalcMethod(calcMethods, mv.Label)
        If mv.CalcMethod.isDisabled Then Exit Sub
        Dim views = getAllViews(doc)
        Dim vCount = 0
        Dim mCount = 0
        Dim rdioOveride As New OverrideGraphicSettings
        Dim cats As Categories = doc.Settings.Categories

        ' Captured so the nested form reads like "Gathering Overridden Categories - View: name".
        Dim baseLabel As String = refPdialog.label.Text

        Using pdialog2 As New ProgressForm
            pdialog2.Text = "Processing Views"
            pdialog2.HelpButton = False
            pdialog2.Show()
            pdialog2.pBar.Minimum = 0
            pdialog2.pBar.Maximum = views.Count
            pdialog2.pBar.Step = 1
            pdialog2.Location = revitLocation2
            pdialog2.myBringToFront

            For Each view As View In views
                pdialog2.label.Text = baseLabel & " - View: " & view.Name
                pdialog2.pBar.PerformStep()
                Windows.Forms.Application.DoEvents()
                ' Abort is reset after the loop, so an abort here ends only this view scan and
                ' main goes on with the next gatherer.
                If Abort Then Exit For

                ' Template-controlled views add nothing to either count.
                If myCategoriesControlledByTemplate(view) Then Continue For

                Dim hasVcatOverride As Boolean = False
                For Each cat As Category In cats
                    If cat.AllowsVisibilityControl(view) Then
                        mCount += 1
                        Dim Ogs As OverrideGraphicSettings = view.GetCategoryOverrides(cat.Id)
                        If myCompareOverrideGraphics(Ogs, rdioOveride) = False Then
                            vCount += 1
                            hasVcatOverride = True
                            ' In Fast mode a view stops at its first override: with 300 categories
                            ' and the first override at the 5th, the total grows by 5 and the
                            ' issue count by 1.
                            If mv.CalcMethod.Fast Then Exit For
                        End If
                    End If
                Next
                If hasVcatOverride Then
                    mv.issueIDs.Add(view.Id)
                End If
            Next

        End Using
        Abort = False

        mv.IssueItemsCount = vCount
        mv.TotalCategoryItemsCount = mCount

    End Sub

    ''' <summary>
    ''' Applies the same default-override comparison to a single view, the active view when none is
    ''' given, and lists the category names.
    ''' </summary>
    Public Shared Sub listOverriddenCats(Optional v As View = Nothing)
        If v Is Nothing Then v = MYactiveDoc.doc.ActiveView

        Dim cats As Categories = v.Document.Settings.Categories
        Dim resu As String = ""

        Dim rdioOveride As New OverrideGraphicSettings
        For Each Cat As Category In cats
            If Cat.AllowsVisibilityControl(v) Then
                Dim Ogs As OverrideGraphicSettings = v.GetCategoryOverrides(Cat.Id)
                If myCompareOverrideGraphics(Ogs, rdioOveride) = False Then
                    resu = resu & Cat.Name & "}"
                End If 'End of overrides
            End If 'End of Allows override
        Next

        advancedErrorlogbox(resu, "Overridden Categories", , ",",
                            "}", "Category")

    End Sub

    ''' <summary>
    ''' For each view, counts hideable elements and those that are hidden or have element overrides
    ''' differing from a default OverrideGraphicSettings; views with any such element become issue
    ''' IDs.
    ''' </summary>
    Public Shared Sub getAllOverriddenElements(ByRef mv As myValMax, doc As Document, refpdialog As ProgressForm)
        mv.Label = "ElOver"
        mv.CalcMethod = getCalcMethod(calcMethods, mv.Label)
        If mv.CalcMethod.isDisabled Then Exit Sub
        Dim views = getAllViews(doc, False, False, True)
        Dim eCount As Integer = 0
        Dim mCount As Integer = 0
        Dim rdioOveride As New OverrideGraphicSettings
        Dim baseLabel As String = refpdialog.label.Text
        Using pdialog2 As New ProgressForm
            pdialog2.Text = "Processing Views"
            pdialog2.HelpButton = False
            pdialog2.Show()
            pdialog2.pBar.Minimum = 0
            pdialog2.pBar.Maximum = views.Count
            pdialog2.pBar.Step = 1
            pdialog2.Location = revitLocation2
            pdialog2.myBringToFront
            For Each view As View In views
                pdialog2.label.Text = baseLabel & " - View: " & view.Name
                pdialog2.pBar.PerformStep()
                Windows.Forms.Application.DoEvents()
                If Abort Then Exit For
                Dim eidInView = getAllElementsInView(view, Nothing)
                Dim hiddenCats = getHiddenItemsinView(view)
                ' View-owned hidden elements are appended to the elements collected in the view.
                eidInView = eidInView.myConcat(hiddenCats)
                Dim hasElementOverride As Boolean = False


                For Each eid As ElementId In eidInView
                    Dim ele As Element = myGetElement(eid, doc)

                    If ele.CanBeHidden(view) Then
                        mCount += 1
                        ' A hidden element is counted once and skips the override check that
                        ' follows.
                        If ele.IsHidden(view) Then
                            eCount += 1
                            hasElementOverride = True
                            If mv.CalcMethod.Fast Then Exit For
                            Continue For
                        End If
                        Dim Ogs As OverrideGraphicSettings = view.GetElementOverrides(eid)
                        If myCompareOverrideGraphics(Ogs, rdioOveride, True, "", "") = False Then
                            eCount += 1
                            hasElementOverride = True
                            If mv.CalcMethod.Fast Then Exit For
                        End If

                    End If

                Next
                If hasElementOverride Then mv.issueIDs.Add(view.Id)
            Next

        End Using
        ' As in the category scan, Abort is cleared so main keeps gathering.
        Abort = False

        mv.IssueItemsCount = eCount
        mv.TotalCategoryItemsCount = mCount


    End Sub

    ''' <summary>
    ''' Collects elements of MYactiveDoc.doc owned by the view that can be hidden, are not named
    ''' "ExtentElem" and are hidden in it.
    ''' </summary>
    Public Shared Function getHiddenItemsinView(view As View) As List(Of ElementId)
        Dim col As Autodesk.Revit.DB.FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(MYactiveDoc.doc)
        Dim f As ElementOwnerViewFilter = New ElementOwnerViewFilter(view.Id)
        Dim collection As IList(Of Element) = col.WherePasses(f).ToElements()
        Dim hiddenIDs As ICollection(Of ElementId) = New List(Of ElementId)
        For Each elem As Element In collection
            ' And binds tighter than AndAlso, so IsHidden is called only after the CanBeHidden and
            ' name tests both pass.
            If elem.CanBeHidden(view) And Not elem.Name = "ExtentElem" AndAlso elem.IsHidden(view) Then
                hiddenIDs.Add(elem.Id)
            End If
        Next

        Return hiddenIDs
    End Function

    ''' <summary>
    ''' Two links give "Linked Documents}{A{pathA}{B{pathB}", a header row followed by rows with an
    ''' empty first column.
    ''' </summary>
    Public Shared Function GetRevitLinks(doc As Document) As String
        Dim links = GetLinkedDocuments(doc, "")
        If links IsNot Nothing AndAlso links.Count > 0 Then
            Dim resp As String = ""
            For Each lnkDoc As Document In links
                resp = resp & "{" & lnkDoc.Title & "{" &
                       getRevitProjectPath(lnkDoc, False) & "}"
            Next
            Return "Linked Documents}" & resp

        Else
            Return "No Linked documents}"
        End If
    End Function

    ''' <summary>
    ''' Only user worksets are listed, each with its element count.
    ''' </summary>
    Public Shared Function Getworksets(doc As Document) As String
        Dim works = myGetWorksets(doc, WorksetKind.UserWorkset)
        If works IsNot Nothing AndAlso works.Count > 0 Then
            Dim resp As String = ""
            For Each wset As Workset In works
                resp = resp & "{" & wset.Name & "{" &
                       GetAllElementsOfWorkset(doc, wset).Count & "}"
            Next
            Return "Worksets}" & resp

        Else
            Return "No Worksets}"
        End If
    End Function
    ''' <summary>
    ''' The option list comes from getDesignOptionsAsSortedList, which is not given doc; only the
    ''' element counts use doc.
    ''' </summary>
    Public Shared Function GetDesignOptions(doc As Document) As String
        Dim designOs = getDesignOptionsAsSortedList("{")
        If designOs IsNot Nothing AndAlso designOs.Count > 0 Then
            Dim resp As String = ""
            For Each dop As DesignOption In designOs.Values
                resp = resp & "{" & dop.Name & "{" &
                       GetAllElementsOfDesignOption(doc, dop).Count & "}"
            Next
            Return "Design Options}" & resp

        Else
            Return "No Design Options}"
        End If
    End Function
    ''' <summary>
    ''' The issue count is the difference between two getrooms calls that differ only in their
    ''' second argument: 120 and 112 give 8 issues out of 120.
    ''' </summary>
    Public Shared Sub getRooms(ByRef mv As myValMax, doc As Document)
        mv.Label = "Rooms"
        mv.CalcMethod = getCalcMethod(calcMethods, mv.Label)
        If mv.CalcMethod.isDisabled Then Exit Sub
        Dim totalToInc As Long = roomData.getrooms(doc, False, Nothing, Nothing, False, True, Nothing, False).Count
        Dim totalToEx As Long = roomData.getrooms(doc, True, Nothing, Nothing, False, True, Nothing, False).Count
        Dim issueCount As Long = totalToInc - totalToEx
        mv.IssueItemsCount = issueCount
        mv.TotalCategoryItemsCount = totalToInc
    End Sub

    ''' <summary>
    ''' Rooms with Area below 10 in Revit internal units are offered for deletion; a zero area is
    ''' shown as "Unplaced", any other area formatted in project units.
    ''' </summary>
    Public Shared Sub deleteRooms(Optional doc As Document = Nothing)
        If doc Is Nothing Then doc = MYactiveDoc.doc
        Dim rms = roomData.getrooms(doc, False, Nothing, Nothing, False, True, Nothing, False)
        Dim arRms As New List(Of Architecture.Room)
        For Each rm As Architecture.Room In rms
            If rm.Area < 10 Then arRms.Add(rm)
        Next

        Dim resp As String = ""
        For Each rm In arRms
            If rm.Area > 0 Then
                resp = resp & rm.Id.ToString & "{" & rm.Name & "{" &
                       rm.Number & "{" &
                       unitsNativetoProjDisplay(rm.Area, SpecTypeId.Area, 2) & "}"
            Else
                resp = resp & rm.Id.ToString & "{" & rm.Name & "{" &
                       rm.Number & "{Unplaced}"
            End If
        Next

        Dim chosen As String = advancedErrorlogbox(resp, "Null/Small Rooms", "Delete", "{", "}",
                                                   "ID{Name{Number{Issue", True, Nothing, True, 1, 0, 0,
                                                   "No rooms Found", False, True, Nothing, True, True, True, "",
                                                   False, False, Nothing, False, Nothing, False)


        ' A result of "2" ends the method without deleting; otherwise the chosen rows' first
        ' column holds the room IDs.
        If chosen = "2" Then Exit Sub
        Dim strArray(,) = stringToArray(chosen, False, "}", "{", -1, -1)

        Dim idList As New List(Of ElementId)
        For i = 0 To strArray.GetUpperBound(0)
            idList.Add(New ElementId(CInt(strArray(i, 0))))
        Next
        transStart("Delete Rooms", False)

        ' All chosen rooms are deleted in one transaction.
        doc.Delete(idList)
        transStop(True, False, False)
    End Sub
    ''' <summary>
    ''' Besides counting model lines, this replaces the current UI selection with them; the total is
    ''' allElementsCnt from the last main run.
    ''' </summary>
    Public Shared Sub getModelLines(ByRef mv As myValMax, doc As Document)
        mv.Label = "Model"
        mv.CalcMethod = getCalcMethod(calcMethods, mv.Label)
        If mv.CalcMethod.isDisabled Then Exit Sub
        Dim fili As List(Of Element) = getAllModelLinesasEle(doc)
        Dim filt As List(Of ElementId) = fili.myToIdList
        Dim uidoc As UIDocument = New UIDocument(doc)
        uidoc.Selection.SetElementIds(filt)
        mv.IssueItemsCount = filt.Count
        mv.TotalCategoryItemsCount = allElementsCnt
    End Sub

    Public Shared Function getAllModelLinesasEle(doc As Document) As List(Of Element)
        Dim CurveFilter = New CurveElementFilter(CurveElementType.ModelCurve)
        Dim cOllect = New FilteredElementCollector(doc) _
            .WherePasses(CurveFilter)
        ''Filter for only Model Lines - There is no CurveElementType CAtegory filter
        Return cOllect.Where(Function(X) X.CreatedPhaseId.Equals(ElementId.InvalidElementId) = False).ToList
    End Function

    ''' <summary>
    ''' Finds or creates a 3D view named "ModelLines-Check", detaches its template and hides every
    ''' model category except the one with integer ID -2000051 and tag categories, then reports the
    ''' line count.
    ''' </summary>
    Public Shared Sub modelLineViewCreator(Optional doc As Document = Nothing)
        If doc Is Nothing Then setToMyActiveDocIfNothing(doc)
        Dim allLines = getAllModelLinesasEle(setActiveView.Document)
        Dim view3D As View3D = Nothing
        Dim viewFound As Boolean = chkViewExists_Delete("ModelLines-Check", False, view3D, ViewType.ThreeD, Nothing, False, Nothing, Nothing, Nothing)
        If Not viewFound Then
            transStart("Create View")
            view3D = create3d()
            doc.Regenerate()
            view3D.Name = "ModelLines-Check"
            transStop()
        End If
        Dim cnt As Integer = allLines.Count
        ' The view is isolated only when lines exist and a view was found or created.
        If cnt > 0 AndAlso view3D IsNot Nothing Then
            Dim id = view3D.Id
            openView(id)
            transStart("Isolate Model Lines") 'search all these categories and switch them off
            ' The template is removed first because hiding categories on a view controlled by a
            ' template would not be allowed.
            view3D.ViewTemplateId = ElementId.InvalidElementId
            Dim cats = getAllBuiltinCats().myAsList

            For Each cat In cats
                'If category is allowed to be hidden AND is not a modelline
                If cat.Id.IntegerValue.Equals(-2000051) = False AndAlso cat.IsTagCategory = False Then
                    If cat.CategoryType.Equals(CategoryType.Model) AndAlso
                       cat.AllowsVisibilityControl(view3D) Then
                        view3D.SetCategoryHidden(cat.Id, True)
                    End If
                End If
            Next
            transStop()
        End If

        If cnt = 0 Then
            MsgBox("No Model Lines were found")
        Else
            MsgBox("Found " & cnt & " Model Lines")
        End If

    End Sub

    ''' <summary>
    ''' Issue count is in-place family instances; the total is all family instances.
    ''' </summary>
    Public Shared Sub getInplaceFamilies(ByRef mv As myValMax, doc As Document)
        mv.Label = "Inplace"
        mv.CalcMethod = getCalcMethod(calcMethods, mv.Label)
        If mv.CalcMethod.isDisabled Then Exit Sub
        Dim allInPlaceFams As List(Of FamilyInstance) = Utils.getallinplaceFamilies(doc)

        mv.IssueItemsCount = allInPlaceFams.Count
        mv.TotalCategoryItemsCount = getAllFamilyInstances(doc, Nothing, Nothing, Nothing).Count
    End Sub

    ''' <summary>
    ''' Counts views that myIsViewOnSheet reports as not placed on a sheet; project browser views
    ''' are in the total but never counted as issues, and no issue IDs are stored.
    ''' </summary>
    Public Shared Sub getViews(ByRef mv As myValMax, doc As Document)
        mv.Label = "Views"
        mv.CalcMethod = getCalcMethod(calcMethods, mv.Label)
        If mv.CalcMethod.isDisabled Then Exit Sub
        Dim allViews As List(Of View) = getAllViews(, , True)

        mv.TotalCategoryItemsCount = allViews.Count
        Dim issCnt As Integer = 0
        For Each vw As View In allViews
            If vw.ViewType.Equals(ViewType.ProjectBrowser) Then Continue For
            If myIsViewOnSheet(vw, False, Nothing, Nothing, False) = False Then issCnt += 1
        Next

        mv.IssueItemsCount = issCnt

    End Sub
    ''' <summary>
    ''' Views with no view template are issues, and their IDs are kept for openIDsofData.
    ''' </summary>
    Public Shared Sub getViewsNoTemplate(ByRef mv As myValMax, doc As Document)
        mv.Label = "ViewsNoTemplate"
        mv.CalcMethod = getCalcMethod(calcMethods, mv.Label)
        If mv.CalcMethod.isDisabled Then Exit Sub
        Dim allViews As List(Of View) = getAllViews(doc, False, False, False)


        mv.TotalCategoryItemsCount = allViews.Count
        Dim issCnt As Integer = 0
        For Each vw As View In allViews
            If vw.ViewTemplateId.Equals(ElementId.InvalidElementId) Then
                issCnt += 1
                mv.issueIDs.Add(vw.Id)
            End If
        Next

        mv.IssueItemsCount = issCnt

    End Sub

    ''' <summary>
    ''' Only the number of import instances is set; the total is left as the new myValMax has it.
    ''' </summary>
    Public Shared Sub getImports(ByRef mv As myValMax, doc As Document)
        mv.Label = "Imports"
        mv.CalcMethod = getCalcMethod(calcMethods, mv.Label)
        If mv.CalcMethod.isDisabled Then Exit Sub
        Dim importFilter As New ElementClassFilter(GetType(ImportInstance))
        Dim importCollector As New FilteredElementCollector(doc)
        importCollector.WherePasses(importFilter)

        mv.IssueItemsCount = importCollector.Count
    End Sub

    ''' <summary>
    ''' Warnings are compared with the count of all elements, which is collected again here.
    ''' </summary>
    Public Shared Sub getWarnings(ByRef mv As myValMax, doc As Document)
        mv.Label = "Warnings"
        mv.CalcMethod = getCalcMethod(calcMethods, mv.Label)
        If mv.CalcMethod.isDisabled Then Exit Sub
        Dim warnings As IList(Of FailureMessage) = doc.GetWarnings
        Dim eleCount As Integer = getAllElementIDS(doc, False).Count
        mv.IssueItemsCount = warnings.Count
        mv.TotalCategoryItemsCount = eleCount

    End Sub

    ''' <summary>
    ''' Each row is the warning text and the number of failing elements; with noDisplay the string
    ''' is returned without showing the dialog.
    ''' </summary>
    Public Shared Function listWarnings(Optional doc As Document = Nothing, Optional noDisplay As Boolean = False) As String
        setToMyActiveDocIfNothing(doc)
        Dim warnings As IList(Of FailureMessage) = doc.GetWarnings
        Dim sum As String = ""
        Dim warnCat As String = ""
        If noDisplay Then warnCat = " -- Warning{"
        For Each fm As FailureMessage In warnings
            sum = sum & warnCat & fm.GetDescriptionText & "{" &
                  fm.GetFailingElements.Count & "}"
        Next
        If noDisplay Then
            Return sum
        End If

        advancedErrorlogbox(sum, "Warning Messages", "OK", "{", "}", "Warning{Count", False, Nothing, False,
                            1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True,
                            Nothing, False, Nothing, False)
        Return sum
    End Function

    ''' <summary>
    ''' The group type analysis runs only when at least one group instance exists; otherwise both
    ''' counts are set to zero.
    ''' </summary>
    Public Shared Sub getgroups(ByRef mv As myValMax, doc As Document)
        mv.Label = "Groups"
        mv.CalcMethod = getCalcMethod(calcMethods, mv.Label)
        If mv.CalcMethod.isDisabled Then Exit Sub
        Dim collector As New FilteredElementCollector(doc)
        collector.OfClass(GetType(Group))

        If collector.ToElements.Count > 0 Then
            getZeroOneInstanceGroupType(mv, doc)
        Else 'MAke book keeping happy
            mv.TotalCategoryItemsCount = 0
            mv.IssueItemsCount = 0
        End If
    End Sub

    ''' <summary>
    ''' With 10 group types, 2 unused and 3 placed once, the total is 10 and 5 is added to the issue
    ''' count.
    ''' </summary>
    Public Shared Sub getZeroOneInstanceGroupType(ByRef mv1 As myValMax, doc As Document)
        ' tot issues = double instances + not used instances
        Dim collector As New FilteredElementCollector(doc)

        collector.OfClass(GetType(GroupType))
        Dim types As List(Of ElementId) = collector.ToElementIds
        mv1.TotalCategoryItemsCount = types.Count
        Dim zeroTypes As New List(Of ElementId)
        For Each typeid As ElementId In types
            If CType(doc.GetElement(typeid), GroupType).Groups.Size <= 1 Then
                mv1.IssueItemsCount += 1
                zeroTypes.Add(typeid)
            End If
        Next
        ' Replaces the issue ID list with the types that have zero or one instance.
        mv1.issueIDs = zeroTypes

    End Sub

    ''' <summary>
    ''' Red rises and green falls with the bar's fill: at a quarter full R is 64 and G is 191.
    ''' </summary>
    Public Function setProgressBarColor(pb As System.Windows.Forms.ProgressBar)
        Dim R As UInteger = CType(255 * (pb.Value / pb.Maximum), UInteger) ' 0 to 255
        Dim G As UInteger = CType((255 - R), UInteger) ' 255 to 0
        Dim B As UInteger = CType(0, UInteger)
        pb.ForeColor = System.Drawing.Color.FromArgb(R, G, B)
    End Function


    ''' <summary>
    ''' Returns the index of the first entry with this label, or -1 when there is none.
    ''' </summary>
    Public Shared Function getindexof(data As List(Of myValMax), NameVal As String) As Integer
        Dim cnt As Integer = 0
        For Each counts In data
            If counts.Label = NameVal Then Return cnt
            cnt += 1
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Returns the first entry with this label, or Nothing, which callers must handle.
    ''' </summary>
    Public Shared Function getDataVal(data As List(Of myValMax), NameVal As String) As myValMax
        For Each det In data
            If det.Label = NameVal Then Return det
        Next
        Return Nothing
    End Function
    Public Shared Function getindexofCalcMethod(data As List(Of calcMethod), NameVal As String) As Integer
        Dim cnt As Integer = 0
        For Each counts In data
            If counts.Group = NameVal Then Return cnt
            cnt += 1
        Next
        Return -1
    End Function

    ''' <summary>
    ''' A label with no settings row gets a disabled placeholder that is added to the list, so later
    ''' lookups return the same object.
    ''' </summary>
    Public Shared Function getCalcMethod(ByRef data As List(Of calcMethod), NameVal As String) As calcMethod
        Dim cnt As Integer = 0
        For Each det In data
            If det.Group = NameVal Then Return det
            cnt += 1
        Next
        Dim cMeth As New calcMethod With {
            .Group = NameVal,
            .CalcPercentMaximum = "Disabled"
        }
        cMeth.disabled()
        data.Add(cMeth)
        Return cMeth
    End Function

    ''' <summary>
    ''' Paint handler: for each entry, recomputes its values and draws its bar 100 pixels right of
    ''' and 10 below its label control, scaled to a 200-pixel width.
    ''' </summary>
    Public Shared Sub drawBars(e As System.Windows.Forms.PaintEventArgs)
        Dim maxBarWidth As Integer = 200

        For Each val As myValMax In data

            Dim lab = getControl(val.labelControl, sharedDia.Controls)
            val.setVals()
            Dim x = lab.Location.X
            Dim y = lab.Location.Y

            If val.isDisabled = False Then

                ' With 10 total plot items, fac is 20, so 5 issues put the marker at 100 pixels
                ' and a critical value of 8 at 160.
                Dim fac As Double = maxBarWidth / val.TotalPlotItemsCount '5 issues * 200 /10
                drawBar(x + 100, y + 10, maxBarWidth, (val.PlotItemsCount * fac), e, val.Label, 20,
                        val.CriticalValue * fac, val.BarColor, val.TotalPlotItemsCount)


                ' The entry's description is shown as both tooltip and text of its bar control.
                Dim pbc = getControl(val.pbControl, sharedDia.Controls)
                sharedDia.ToolTip1.SetToolTip(pbc, val.Description)
                pbc.Text = val.Description

            End If


        Next

    End Sub

    ''' <summary>
    ''' Draws the full coloured bar, a black marker at toval, a red marker at critVal, and the end
    ''' value as text.
    ''' </summary>
    Public Shared Function drawBar(x As Int32,
                                       y As Int32,
                                       max As Int32,
                                       toval As Int32,
                                       e As System.Windows.Forms.PaintEventArgs,
                                       label As String,
                                       Optional barWidth As Int32 = 20,
                                       Optional critVal As Int32 = Nothing,
                                       Optional barCol As Color = Nothing,
                                       Optional barEndVal As String = "")
        Dim pen1 As System.Drawing.Pen
        pen1 = New System.Drawing.Pen(barCol, barWidth)

        e.Graphics.DrawLine(pen1, x, y, x + max,
                            y)
        pen1.Dispose()
        pen1 = New System.Drawing.Pen(Color.Black, barWidth / 4)
        e.Graphics.DrawLine(pen1, x + toval, CSng(y - (barWidth / 2)), x + toval, CSng(y + (barWidth / 2)))
        pen1.Dispose()
        ' critVal Nothing is 0 for an Int32, so a critical value of 0 or one equal to the bar
        ' width draws no red marker.
        If critVal <> Nothing And critVal <> max Then
            pen1 = New System.Drawing.Pen(Color.Red, barWidth / 8)

            e.Graphics.DrawLine(pen1, x + critVal, CSng(y - (barWidth * 0.75)),
                                x + critVal, CSng(y + (barWidth * 0.75)))
            pen1.Dispose()

        End If
        ' drawText subtracts 2 × 20 from y, so the end text placed at y + 20 appears 20 pixels
        ' above the bar centre.
        drawText(x + max - 5, y + 20, e, barEndVal, 20, 6)

    End Function


    ''' <summary>
    ''' Text is drawn 2 × barWidth above y; the font and brush are disposed after each call.
    ''' </summary>
    Public Shared Function drawText(x As Int32,
                                    y As Int32,
                                    e As System.Windows.Forms.PaintEventArgs,
                                    label As String,
                                    Optional barWidth As Int32 = 20,
                                    Optional textHeight As Int32 = 12)

        Dim font1 As New System.Drawing.Font("Arial Bold", textHeight)
        Dim myBrush As New System.Drawing.SolidBrush(Color.Black)
        e.Graphics.DrawString(label, font1, myBrush, x,
                              (y - (2 * barWidth)))
        myBrush.Dispose()
        font1.Dispose()
    End Function

    ''' <summary>
    ''' Maps a 0 to 1 factor onto green, yellow and red: 0.25 gives R 128, G 255; 0.5 gives yellow;
    ''' 0.75 gives R 255, G 128; 1 gives pure red.
    ''' </summary>
    Public Shared Function getColorbyFactor(fac As Double) As Color
        ' Double.Equals treats NaN as equal to NaN, so NaN becomes 0 and shows green.
        If fac.Equals(Double.NaN) Then fac = 0
        If fac > 1 Then fac = 1
        If fac < 0 Then fac = 0
        Dim rr As Byte = 0
        Dim gr As Byte = 0
        Dim br As Byte = 0

        If fac <= 0.5 Then
            gr = 255
        Else
            Dim target As Double = fac - 0.5
            gr = 255 - (255 * (target * 2))
        End If

        br = 0

        If fac >= 0.5 Then
            rr = 255
        Else
            Dim target As Double = (0.5 - fac)

            rr = (255 - (255 * (target * 2)))
        End If

        Return Color.FromArgb(rr, gr, br)
    End Function

End Class
