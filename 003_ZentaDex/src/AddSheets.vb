' Revit external command that moves sheet data between the open project and a spreadsheet, in both
' directions. main shows the dialog repeatedly and picks an action from the button that had focus
' when the dialog closed. The actions are a round-trip export keyed by UniqueID, an export laid
' out for creating sheets in another project, an import that writes values back onto sheets
' matched by UniqueID, and creation of new sheets from rows naming a title block family and type.
' The shared fields hold the UI document, the application and the chosen file path, which every
' export and import method reads, so main sets outFile before calling any of them. Exports build a
' two-dimensional string array with fixed leading columns, then sheet parameters taken from the
' first sheet, then title block parameters whose headers carry a "TBlock:" prefix, and the import
' paths read that same header convention back.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' Manual transaction mode means Revit opens no transaction for the command, so every edit below
''' runs between Utils.transStart and Utils.transStop calls.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class AddSheets
    Implements Autodesk.Revit.UI.IExternalCommand

    ''' <summary>
    ''' Shared fields persist between runs of the command; mdoc, app and outFile are reassigned on
    ''' each run before any helper reads them.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' Full path of the spreadsheet used by every export and import method; main refreshes it from
    ''' the dialog text box after each dialog close.
    ''' </summary>
    Public Shared outFile As String

    ''' <summary>
    ''' Stores the application and active UI document in the shared fields before main runs, because
    ''' the export, import and creation code reads mdoc.Document rather than taking the document as
    ''' an argument.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        app = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        main()
        Utils.transStop(True, False, False)
    End Function

    ''' <summary>
    ''' Loops on the dialog until the user cancels or the create-sheets path passes its checks.
    ''' Export and import actions return to the dialog so several can run in one session; only a
    ''' create-sheets file with a valid header leaves the loop and reaches the sheet creation below
    ''' it.
    ''' </summary>
    Public Sub main()
        Dim myTitleBlock As FamilySymbol
        Utils.transStart("ImportExport", False)
        Dim F As New AddSheetsForm
        Dim ctr As Integer = 0
        ' When the text box is empty, a default path is built from Command.arSaveTo plus a
        ' generated "importsheets" file name.
        If F.tbFile.Text = "" Then
            F.tbFile.Text = Command.arSaveTo & Utils.excelFileName("importsheets")

        End If
        outFile = F.tbFile.Text
        Dim ArrLines As String(,)
        Dim tbArray As List(Of ElementId)
        Do
            ' Any result other than OK returns from main straight away, so no sheets are created.
            Dim res As System.Windows.Forms.DialogResult = F.ShowDialog()
            If res = System.Windows.Forms.DialogResult.OK Then
                ' OK button pressed, process form here
            Else
                Exit Sub
            End If
            outFile = F.tbFile.Text
            ' The active control at close identifies which button was pressed; any control other
            ' than the three named buttons falls through to the create-sheets branch.
            If F.ActiveControl.Equals(F.cmdExport) Then
                exportSheets(F.cbWriteOnly.Checked, F.cbRevComm.Checked)
            ElseIf F.ActiveControl.Equals(F.cmdExportCreate) Then
                exportSheetsForCreation(True)
            ElseIf F.ActiveControl.Equals(F.cmdImport) Then
                ' A missing file shows a message and re-shows the dialog instead of leaving the
                ' command.
                If Not System.IO.File.Exists(outFile) Then
                    MsgBox(Utils.wrap(outFile, False, False, ",") & " does not exist. Please rectify.")
                    Continue Do
                End If
                ' The import gets its own transaction, opened and closed around importSheets on
                ' this pass of the loop.
                Utils.transStart("ZentaDex", False)
                importSheets()
                Utils.transStop(False, False, False)

            Else
                If Not System.IO.File.Exists(outFile) Then
                    MsgBox(Utils.wrap(outFile, False, False, ",") & " does not exist. Please rectify.")
                    Continue Do
                End If
                'import the sheets. expecting Sheet Name and SheetNumber as the first two parameters
                ArrLines = Utils.ExcelRead(outFile, 0, 0, False, -1, "", False, False, False, False, "Select Sheet")
                ' Counter reset here; it is only incremented later, once per sheet actually
                ' created.
                ctr = 0
                'load integrated titleblocks collector

                Dim titleBlocks As List(Of Element) = New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(FamilySymbol)).OfCategory(BuiltInCategory.OST_TitleBlocks).WhereElementIsElementType().ToElements
                'make the titleblock array
                tbArray = New List(Of ElementId)
                ' Gathers the ids of every title block type in the project; TryCast skips any
                ' element that is not a FamilySymbol.
                For Each coll As Object In titleBlocks
                    Dim tbtype As FamilySymbol = TryCast(coll, FamilySymbol)
                    If tbtype IsNot Nothing Then
                        tbArray.Add(tbtype.Id)
                    End If
                Next

                ' With no title block types there is nothing to place a sheet on, so the loop
                ' returns to the dialog.
                If tbArray.Count = 0 Then
                    MsgBox("No title blocks in project")
                Else


                    ' Writes each available title block as Family:Type to the log so spreadsheet
                    ' names can be checked against it.
                    For Each id In tbArray
                        Dim tbtype As FamilySymbol = myGetElement(id, Nothing)
                        Utils.writelog(tbtype.Family.Name & ":" & tbtype.Name, "", False, False, False, False, False, False)
                    Next
                    ' Header check is case-insensitive, so "Sheet Name" or "SHEET NAME" both pass.
                    ' Only this branch exits the loop, leaving ArrLines and tbArray filled for the
                    ' creation loop.
                    If LCase(ArrLines(0, 0)) <> "sheet name" Then
                        MsgBox("First column must be called " & Utils.wrap("Sheet Name", False, False, ","))
                    Else
                        Exit Do
                    End If
                End If

            End If
        Loop
        ' Sheet creation runs in a separate transaction opened after the dialog loop ends.
        Utils.transStart("ZentaDex", False)
        ' Sized to the upper bound of the rows; row 0 is the header, so a file with 10 data rows
        ' has an upper bound of 10.
        Dim myProg As ProgressForm = Utils.progressBar(ArrLines.GetUpperBound(0), "Creating Sheets", True)
        ' Data rows start at 1. Column 0 is the sheet name, 1 the title block family and 2 its
        ' type, matching the layout exportSheetsForCreation writes; later columns are handled in
        ' the inner loop.
        For i = 1 To UBound(ArrLines, 1)

            myProg.pBar.PerformStep()

            Utils.writelog("Creating Sheet Name: " & ArrLines(i, 0), "", False, False, False, False, False, False)

            ' Reset for each row so a match from an earlier row is never reused.
            myTitleBlock = Nothing
            For Each id In tbArray
                Dim tbtype As FamilySymbol = myGetElement(id, Nothing)
                ' Both names must match exactly. A row with family "A1 Frame" and type "Standard"
                ' matches only a symbol whose Family.Name is "A1 Frame" and whose Name is
                ' "Standard".
                If tbtype.Name = ArrLines(i, 2) And tbtype.Family.Name = ArrLines(i, 1) Then
                    myTitleBlock = tbtype
                    Utils.writelog(tbtype.Name & ":" & tbtype.Family.Name, "", False, False, False, False, False, False)
                    Exit For
                End If
            Next
            ' An unmatched row is reported and skipped, and it is not counted in the total.
            If myTitleBlock Is Nothing Then
                MsgBox("Title Block " & Utils.wrap(ArrLines(i, 1) & ":" & ArrLines(i, 2), False, False, ",") & " not found. Check columns 2 and 3" & vbCrLf & "for valid Family and Type")
                Continue For
            End If
            myActivate(myTitleBlock) 'need to activate title plock

            ' A row with no sheet name creates nothing, even though its title block was found and
            ' activated above.
            If ArrLines(i, 0) IsNot Nothing Then
                ' The sheet is created on the matched title block type and then renamed from
                ' column 0.
                Dim mynewsheet As ViewSheet = ViewSheet.Create(mdoc.Document, myTitleBlock.Id)
                mynewsheet.Name = ArrLines(i, 0)

                'if sheet number then do it
                Dim tbFam As FamilyInstance = getTblockFamily(mynewsheet)

                ' Columns from 3 on are routed by their header cell in row 0: a sheet number
                ' header, a title block parameter, or any other sheet parameter.
                For j = 3 To UBound(ArrLines, 2)
                    ' Accepts both "sheetnumber" and "sheet number" in any letter case.
                    If LCase(ArrLines(0, j)) = ("sheetnumber") Or LCase(ArrLines(0, j)) = ("sheet number") Then

                        ' Any exception while setting the number is swallowed, so the sheet keeps
                        ' the number Revit gave it on creation and the rest of the row is still
                        ' processed.
                        Try
                            mynewsheet.SheetNumber = ArrLines(i, j)
                        Catch ex As Exception

                        End Try
                    Else
                        'do the tblock version
                        If ArrLines(0, j).ToLower.Contains("tblock:") Then
                            ' The parameter name is everything after the first colon, so
                            ' "TBlock:Drawn By" becomes "Drawn By". The prefix test lowercases the
                            ' header, so the "TBlock:" headers written by the exports match.
                            Dim myPar As String = ArrLines(0, j).Substring(ArrLines(0, j).IndexOf(":") + 1)

                            ' Written to the title block instance that getTblockFamily finds on
                            ' the new sheet, not to the title block type.
                            Utils.GetSetParVal(tbFam, myPar, ArrLines(i, j), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        Else

                            ' Any other header is treated as the name of a sheet parameter.
                            Utils.GetSetParVal(mynewsheet, ArrLines(0, j), ArrLines(i, j), False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
                        End If
                    End If
                Next

                ctr += 1
                ' DoEvents lets the progress form handle a cancel; Abort is reset before leaving
                ' so the next run does not start cancelled.
                System.Windows.Forms.Application.DoEvents()
                If Utils.Abort Then
                    myProg.Close()
                    Utils.Abort = False
                    Exit Sub
                End If

            End If
        Next
        myProg.Close()
        Utils.transStop(False, False, False)
        ' Reports only the sheets actually created; skipped rows are not included.
        MsgBox("Created " & ctr.ToString & " sheets")
    End Sub

    ''' <summary>
    ''' Collects the names of every parameter on every placed title block instance, leaving out any
    ''' name found in ignore. The SortedList keeps each name once and in sorted order. Returns
    ''' Nothing after a message when no title block instance exists.
    ''' </summary>
    Private Function getAllTblockPars(ignore As String()) As String()
        Dim myTblocks As ICollection(Of Element) = collectorsAR.collectorElemInModel.OfCategory(BuiltInCategory.OST_TitleBlocks).WhereElementIsNotElementType().ToElements()
        If myTblocks.Count = 0 Then
            MsgBox("No title blocks in project. Load a title block and try again.")
            Return Nothing
        End If
        Dim sl As SortedList = New SortedList()
        For Each e In myTblocks
            ' Each collected element is treated as a FamilyInstance, since only placed title
            ' blocks are collected above.
            For Each p As Autodesk.Revit.DB.Parameter In CType(e, FamilyInstance).Parameters
                Dim pName = p.Definition.Name
                If Not Utils.isStringInArray(ignore, pName, False) Then
                    If Not sl.Contains(p.Definition.Name) Then

                        sl.Add(p.Definition.Name, p.Definition.Name)
                    End If
                End If
            Next
        Next
        ' With no names left after filtering, an upper bound of -1 gives an empty array rather
        ' than Nothing.
        Dim keyStrings(sl.Count - 1) As String

        ' Loop through the parameters and add the key names to the array
        For i As Integer = 0 To sl.Count - 1
            keyStrings(i) = sl.GetKey(i)
        Next
        getAllTblockPars = keyStrings

    End Function

    ''' <summary>
    ''' Writes one row per sheet: name, title block family, title block type, sheet number, then
    ''' sheet and title block parameter values. This is the layout main's create path reads. Sheet
    ''' parameters are always gathered with the first flag True here, whatever is passed in.
    ''' </summary>
    Private Function exportSheetsForCreation(writeableonly As Boolean) As Boolean
        ' If the overwrite check fails, nothing is exported.
        If Not Utils.fileOverwrite(outFile, True, True) Then Return False
        Dim SheetsCollector As List(Of Element) = New FilteredElementCollector(mdoc.Document) _
        .OfClass(GetType(ViewSheet)).ToElements
        If SheetsCollector.Count = 0 Then
            MsgBox("You must have at least one sheet already setup in your project. Aborted")
            Return False
        End If
        ' Only the row count is fixed at this point; the array is reallocated below once the
        ' header gives the column count, and the progress bar uses this row count.
        Dim ArrLines As String(,) = New String(SheetsCollector.Count - 1, 20) {}
        Dim ctr As Integer = 0
        Dim myProg As ProgressForm = Utils.progressBar(ArrLines.GetUpperBound(0), "Exporting Sheet Data for Transfer to another project", True)
        ' Parameter ids whose entries are dropped from the sheet columns; the sheet name, number
        ' and title block fields already have fixed columns.
        Dim ignoreParIDs As List(Of BuiltInParameter) = New List(Of BuiltInParameter)
        ignoreParIDs.Add(CType(-1007400, BuiltInParameter))
        ignoreParIDs.Add(CType(-1007401, BuiltInParameter))
        ignoreParIDs.Add(BuiltInParameter.ELEM_FAMILY_AND_TYPE_PARAM)
        ignoreParIDs.Add(BuiltInParameter.ELEM_TYPE_PARAM)
        ignoreParIDs.Add(BuiltInParameter.ELEM_FAMILY_PARAM)
        ignoreParIDs.Add(CType(-1005147, BuiltInParameter))
        ignoreParIDs.Add(CType(-1007413, BuiltInParameter))
        ignoreParIDs.Add(CType(-1006322, BuiltInParameter))
        ignoreParIDs.Add(CType(-1005199, BuiltInParameter))
        ignoreParIDs.Add(CType(-1005164, BuiltInParameter))


        Dim uniqueSheetPars As SortedList(Of String, Parameter) = New SortedList(Of String, Parameter)
        Dim vs As ViewSheet = SheetsCollector(0)

        myProg.pBar.PerformStep()
        ' Sheet columns come from the first sheet only, so parameters present only on other sheets
        ' get no column.
        uniqueSheetPars = Utils.getUniquePars(vs, True, False)
        Dim ignorePars As List(Of String) = New List(Of String)
        ' Each id is compared as its integer text, and removal is by substring. A key is dropped
        ' when it contains, for example, "-1007400", so matching depends on the keys returned by
        ' getUniquePars containing the numeric id.
        For Each p As Integer In ignoreParIDs
            For Each k In uniqueSheetPars.Keys

                If k.Contains(p.ToString) Then ignorePars.Add(k)
            Next
        Next
        ' Keys are removed after the scan because removing them while enumerating Keys would
        ' throw.
        For Each k In ignorePars
            uniqueSheetPars.Remove(k)
        Next

        'now get all unique tblock params
        Dim uniqueTblockFams As List(Of ElementId) = New List(Of ElementId)
        Dim uniqueTblockPars As SortedList(Of String, Parameter) = New SortedList(Of String, Parameter)

        ' Title block parameters are gathered once per distinct title block type and merged by
        ' key, with the first definition kept for a duplicate key. Sheets with no title block add
        ' nothing.
        For Each v As ViewSheet In SheetsCollector
            Dim tblock As FamilyInstance = getTblockFamily(v)
            If tblock Is Nothing Then Continue For
            If uniqueTblockFams.Contains(tblock.Symbol.Id) Then Continue For
            Dim tempSL As SortedList(Of String, Parameter) = Utils.getUniquePars(tblock, True, True)
            uniqueTblockFams.Add(tblock.Symbol.Id)
            For Each pp In tempSL
                If Not uniqueTblockPars.ContainsKey(pp.Key) Then
                    uniqueTblockPars.Add(pp.Key, pp.Value)
                End If
            Next
        Next

        ' The four fixed headers line up with the columns main's create path reads: the "Sheet
        ' Name" check, family in column 1, type in column 2, and "Sheet Number" recognised by
        ' name.
        Dim ParVals As String = "Sheet Name,titleBlockFamily,titleBlockType,Sheet Number,"
        For Each p In uniqueSheetPars.Values

            ParVals = ParVals & p.Definition.Name & ","

        Next
        For Each p In uniqueTblockPars.Values
            ParVals = ParVals & "TBlock:" & p.Definition.Name & ","
        Next
        ' The trailing comma is trimmed before the split so the header has no empty last column.
        ParVals = trimEnd(ParVals, ",")
        Dim arrHeader As String() = Utils.stringToSingleArray(ParVals, ",")
        ArrLines = New String(ArrLines.GetUpperBound(0), arrHeader.GetUpperBound(0)) {}
        For Each vs In SheetsCollector
            myProg.pBar.PerformStep()
            ArrLines(ctr, 0) = vs.Name

            Dim tblockFam As FamilyInstance = getTblockFamily(vs)
            ' Sheets without a title block are written with these placeholder names; main creates
            ' such a row only if the target project has a title block with exactly these family
            ' and type names.
            Dim tblockId As String = "Dummy"
            Dim tblocktype As String = "Dummy Type"
            If tblockFam IsNot Nothing Then
                tblockId = tblockFam.Symbol.Family.Name
                tblocktype = tblockFam.Name
            End If
            ArrLines(ctr, 1) = tblockId
            ArrLines(ctr, 2) = tblocktype
            ArrLines(ctr, 3) = vs.SheetNumber

            ' Values are fetched by Definition in SortedList order, which matches the header
            ' order. With 2 sheet parameters they fill columns 4 and 5, and title block values
            ' start at column 6.
            Dim startCol As Integer = 4
            For c As Integer = 0 To uniqueSheetPars.Values.Count - 1
                ArrLines(ctr, startCol + c) = myParVal(vs.Parameter(uniqueSheetPars.ElementAt(c).Value.Definition))
            Next
            startCol = 4 + uniqueSheetPars.Values.Count
            ' For a sheet without a title block, its title block columns stay Nothing.
            If tblockFam IsNot Nothing Then
                For c As Integer = 0 To uniqueTblockPars.Values.Count - 1
                    ArrLines(ctr, startCol + c) = myParVal(tblockFam.Parameter(uniqueTblockPars.ElementAt(c).Value.Definition))
                Next
            End If
            ctr += 1

            System.Windows.Forms.Application.DoEvents()
            If Utils.Abort Then
                myProg.Close()
                Utils.Abort = False
                Return False
            End If
        Next
        myProg.Close()
        Utils.ExcelWrite(outFile, ArrLines, arrHeader, True, False, False, Nothing, True, False, True, Nothing, False, False, ":")
        MsgBox("Exported " & SheetsCollector.Count.ToString & " to " & Utils.wrap(outFile, False, False, ","))
    End Function

    ''' <summary>
    ''' Returns the first title block instance the collector finds for the given view, or Nothing
    ''' when there is none. v is late-bound and only needs an id member.
    ''' </summary>
    Private Function getTblockFamily(v As Object) As FamilyInstance
        Dim tBlockColl As ICollection(Of Element) = collectorsAR.collectorElemInView(v.id, Nothing).OfCategory(BuiltInCategory.OST_TitleBlocks).WhereElementIsNotElementType().ToElements()
        If tBlockColl.Count > 0 Then Return tBlockColl.First Else Return Nothing
    End Function

    ''' <summary>
    ''' Round-trip export keyed by UniqueID so importSheets can find each sheet again. writeableonly
    ''' is passed to getUniquePars for both sheet and title block parameters, and a revision
    ''' comments column can be appended at the end.
    ''' </summary>
    Private Function exportSheets(writeableonly As Boolean, Optional includeRevComments As Boolean = False) As Boolean
        If Not Utils.fileOverwrite(outFile, True, True) Then Return False
        Dim SheetsCollector As List(Of Element) = New FilteredElementCollector(mdoc.Document) _
        .OfClass(GetType(ViewSheet)).ToElements
        If SheetsCollector.Count = 0 Then
            MsgBox("You must have at least one sheet already setup in your project. Aborted")
            Return False
        End If
        Dim ArrLines As String(,) = New String(SheetsCollector.Count - 1, 20) {}
        Dim ctr As Integer = 0
        Dim myProg As ProgressForm = Utils.progressBar(ArrLines.GetUpperBound(0), "Exporting Sheet Data for Transfer to another project", True)
        ' A longer ignore list than the creation export; removal below works the same way, by the
        ' integer text of each id.
        Dim ignoreParIDs As List(Of BuiltInParameter) = New List(Of BuiltInParameter)
        ignoreParIDs.Add(CType(-1007400, BuiltInParameter))
        ignoreParIDs.Add(CType(-1007401, BuiltInParameter))
        ignoreParIDs.Add(BuiltInParameter.ELEM_FAMILY_AND_TYPE_PARAM)
        ignoreParIDs.Add(BuiltInParameter.ELEM_TYPE_PARAM)
        ignoreParIDs.Add(BuiltInParameter.ELEM_FAMILY_PARAM)
        ignoreParIDs.Add(CType(-1005147, BuiltInParameter))
        ignoreParIDs.Add(CType(-1007413, BuiltInParameter))
        ignoreParIDs.Add(CType(-1005199, BuiltInParameter))
        ignoreParIDs.Add(CType(-1005164, BuiltInParameter))
        ignoreParIDs.Add(BuiltInParameter.ELEM_CATEGORY_PARAM)
        ignoreParIDs.Add(BuiltInParameter.ELEM_CATEGORY_PARAM_MT)
        ignoreParIDs.Add(CType(-1012106, BuiltInParameter))
        ignoreParIDs.Add(CType(-1139998, BuiltInParameter))
        ignoreParIDs.Add(CType(-1012109, BuiltInParameter))
        ignoreParIDs.Add(CType(-1139999, BuiltInParameter))
        ignoreParIDs.Add(CType(-1006601, BuiltInParameter))
        ignoreParIDs.Add(CType(-1002002, BuiltInParameter))
        ignoreParIDs.Add(CType(-1002000, BuiltInParameter))
        ignoreParIDs.Add(CType(-1002001, BuiltInParameter))
        ignoreParIDs.Add(CType(-1139997, BuiltInParameter))

        Dim uniqueSheetPars As SortedList(Of String, Parameter) = New SortedList(Of String, Parameter)
        Dim vs As ViewSheet = SheetsCollector(0)

        myProg.pBar.PerformStep()
        uniqueSheetPars = Utils.getUniquePars(vs, writeableonly, False)
        Dim ignorePars As List(Of String) = New List(Of String)
        For Each p As Integer In ignoreParIDs
            For Each k In uniqueSheetPars.Keys

                If k.Contains(p.ToString) Then ignorePars.Add(k)
            Next
        Next
        For Each k In ignorePars
            uniqueSheetPars.Remove(k)
        Next

        'now get all unique tblock params
        Dim uniqueTblockFams As List(Of ElementId) = New List(Of ElementId)
        Dim uniqueTblockPars As SortedList(Of String, Parameter) = New SortedList(Of String, Parameter)

        For Each v As ViewSheet In SheetsCollector
            Dim tblock As FamilyInstance = getTblockFamily(v)
            If tblock Is Nothing Then Continue For
            If uniqueTblockFams.Contains(tblock.Symbol.Id) Then Continue For
            Dim tempSL As SortedList(Of String, Parameter) = Utils.getUniquePars(tblock, writeableonly, True)
            uniqueTblockFams.Add(tblock.Symbol.Id)
            For Each pp In tempSL
                If Not uniqueTblockPars.ContainsKey(pp.Key) Then
                    uniqueTblockPars.Add(pp.Key, pp.Value)
                End If
            Next
        Next

        ' UniqueID must stay in column 0, because importSheets rejects a file whose first header
        ' is anything else.
        Dim ParVals As String = "UniqueID,Sheet Name,Sheet Number,"

        For Each p In uniqueSheetPars.Values

            ParVals = ParVals & p.Definition.Name & ","

        Next
        For Each p In uniqueTblockPars.Values
            ParVals = ParVals & "TBlock:" & p.Definition.Name & ","
        Next
        If includeRevComments Then
            ParVals &= "Revision Comments,"
        End If
        ParVals = trimEnd(ParVals, ",")
        Dim arrHeader As String() = Utils.stringToSingleArray(ParVals, ",")
        ArrLines = New String(ArrLines.GetUpperBound(0), arrHeader.GetUpperBound(0)) {}
        For Each vs In SheetsCollector
            myProg.pBar.PerformStep()
            ArrLines(ctr, 0) = vs.UniqueId.ToString
            ArrLines(ctr, 1) = vs.Name
            ArrLines(ctr, 2) = vs.SheetNumber
            Dim startCol As Integer = 3
            For c As Integer = 0 To uniqueSheetPars.Values.Count - 1
                ArrLines(ctr, startCol + c) = myParVal(vs.Parameter(uniqueSheetPars.ElementAt(c).Value.Definition))
            Next
            startCol = 3 + uniqueSheetPars.Values.Count
            Dim tblockFam As FamilyInstance = getTblockFamily(vs)
            If tblockFam IsNot Nothing Then
                For c As Integer = 0 To uniqueTblockPars.Values.Count - 1
                    ArrLines(ctr, startCol + c) = myParVal(tblockFam.Parameter(uniqueTblockPars.ElementAt(c).Value.Definition))
                Next
            End If
            ' Revision comments go in the last column, at 3 plus the sheet parameter count plus
            ' the title block parameter count. The index is built from counts, so it is the same
            ' for sheets that have no title block.
            If includeRevComments Then
                Dim revComments As String = getRevisionCloudComments(vs)
                ArrLines(ctr, startCol + uniqueTblockPars.Values.Count) = revComments

            End If
            ctr += 1

            System.Windows.Forms.Application.DoEvents()
            If Utils.Abort Then
                myProg.Close()
                Utils.Abort = False
                Return False
            End If
        Next
        myProg.Close()
        Utils.ExcelWrite(outFile, ArrLines, arrHeader, True, False, False, Nothing, True, False, True, Nothing, False, False, ":")
        MsgBox("Exported " & SheetsCollector.Count.ToString & " to " & Utils.wrap(outFile, False, False, ","))
    End Function

    ''' <summary>
    ''' Builds one line per distinct "cloud name, comments" pair for the revision clouds visible in
    ''' the view, sorted and joined with CRLF, with the trailing CRLF removed. Returns "" when the
    ''' view has no clouds. Two clouds with the same name and comment give a single line.
    ''' </summary>
    Public Shared Function getRevisionCloudComments(v As Autodesk.Revit.DB.View) As String
        Dim allClouds As List(Of Element) = New FilteredElementCollector(v.Document, v.Id).OfClass(GetType(RevisionCloud)).ToElements
        If allClouds.Count = 0 Then Return ""
        Dim revcmds As String = ""
        Dim sl As New SortedList
        For Each cloud As RevisionCloud In allClouds
            Dim rev As ElementId = cloud.RevisionId
            Dim Rev2 As Revision = v.Document.GetElement(rev)
            ' VB string concatenation treats a Nothing comment as empty, so such a cloud gives its
            ' name followed by ", ".
            Dim comment As String = cloud.Name & ", " & cloud.Parameter(BuiltInParameter.ALL_MODEL_INSTANCE_COMMENTS).AsString
            If Not sl.ContainsKey(comment) Then sl.Add(comment, comment)
        Next
        For Each item As String In sl.Keys
            revcmds &= item & vbCrLf
        Next
        revcmds = trimEnd(revcmds, vbCrLf)
        Return revcmds
    End Function

    ''' <summary>
    ''' Builds the header from the first sheet's parameter list with UniqueID put in front and
    ''' duplicates removed. Title block names already present among those names are left out, and
    ''' every cell is filled through Utils.GetSetParVal called with "NotSet".
    ''' </summary>
    Private Function exportSheetsOld(writeableonly As Boolean) As Boolean
        Dim SheetsCollector As List(Of Element) = New FilteredElementCollector(mdoc.Document) _
        .OfClass(GetType(ViewSheet)).ToElements
        Dim doHeader As Boolean = True
        Dim ArrLines As String(,) = New String(SheetsCollector.Count - 1, 10) {}
        Dim ctr As Integer = 0
        Dim myProg As ProgressForm = Utils.progressBar(SheetsCollector.Count, "Exporting Sheet Data", True)
        Dim ArrParNames As String() = Nothing
        Dim arrLabelNames As String() = Nothing
        For Each vs As ViewSheet In SheetsCollector

            If doHeader Then
                ArrParNames = Utils.checkForDuplicates(("UniqueID," & Utils.ListPars(vs.Parameters, "", False, True, writeableonly, Nothing, ",", False, vbCrLf, False, Nothing, False).ToString.Replace("""", "")).Split(","c))
                arrLabelNames = getAllTblockPars(ArrParNames)
                doHeader = False
                ' Width is the sheet name count plus the title block name count. With 5 sheet
                ' names (upper bound 4) and 3 title block names (upper bound 2), the last column
                ' index is 4+2+1 = 7, giving 8 columns.
                ReDim ArrLines(SheetsCollector.Count - 1, ArrParNames.GetUpperBound(0) + arrLabelNames.GetUpperBound(0) + 1)
            End If
            For c As Integer = 0 To ArrParNames.GetUpperBound(0)
                ArrLines(ctr, c) = Utils.GetSetParVal(vs, ArrParNames(c), "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            Next
            Dim tblockFam As FamilyInstance = getTblockFamily(vs)
            Dim startingCol As Double = ArrParNames.GetUpperBound(0) + 1
            For c As Integer = 0 To arrLabelNames.GetUpperBound(0)
                ArrLines(ctr, CInt(c + startingCol)) = Utils.GetSetParVal(tblockFam, arrLabelNames(c), "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            Next
            ctr += 1

            System.Windows.Forms.Application.DoEvents()
            If Utils.Abort Then
                myProg.Close()
                Utils.Abort = False
                Return False
            End If
        Next
        myProg.Close()
        Dim arrHeader As String() = ArrParNames
        ' ReDim Preserve allocates a new array for arrHeader, so ArrParNames keeps its original
        ' length while the title block headers are appended.
        ReDim Preserve arrHeader(ArrParNames.GetUpperBound(0) + arrLabelNames.GetUpperBound(0) + 1)
        Dim firstField As Integer = ArrParNames.GetUpperBound(0) + 1
        For c As Integer = 0 To arrLabelNames.GetUpperBound(0)
            arrHeader(c + firstField) = "tblock:" & arrLabelNames(c)
        Next
        Utils.ExcelWrite(outFile, ArrLines, arrHeader, True, False, False, Nothing, True, False, True, Nothing, False, False, ":")
        MsgBox("Exported " & SheetsCollector.Count.ToString & " to " & Utils.wrap(outFile, False, False, ","))
    End Function


    ''' <summary>
    ''' Updates existing sheets from a file written by exportSheets. Each row's UniqueID locates the
    ''' sheet, and every other column is written to the sheet or its title block according to the
    ''' header. Each change or failure is collected into one log shown at the end.
    ''' </summary>
    Private Function importSheets() As Boolean
        Dim ArrLines As String(,) = Utils.ExcelRead(outFile, 0, 0, False, -1, "", True, False, False, False, "Select Sheet")
        ' The comparison is case-sensitive, so the header must read exactly "UniqueID".
        If ArrLines(0, 0) <> "UniqueID" Then
            MsgBox("First field must be UniqueID")
            Return False
        End If
        Dim updateCtr As Integer = 0
        Dim logStr As String = ""
        Dim myProg As ProgressForm = Utils.progressBar(ArrLines.GetUpperBound(0), "Importing Sheet Data", True)

        For i = 1 To UBound(ArrLines, 1)
            myProg.pBar.PerformStep()
            ' Processing stops at the first row for which Utils.authCounter returns False.
            If Not Utils.authCounter(3, 10, i) Then Exit For
            'get the sheet id
            If ArrLines(i, 0) Is Nothing Then Continue For

            Dim mysheet As Element
            Try
                mysheet = mdoc.Document.GetElement(ArrLines(i, 0))
            Catch ex As Exception
                logStr &= "FAILED - UniqueID value has caused an issue. Line " & (i + 1).ToString & "}"
                Continue For
            End Try

            If mysheet Is Nothing Then
                logStr &= "FAILED - Sheet of UniqueID " & ArrLines(i, 0) & " not found." & "}"

            ElseIf Not Utils.getWSIsEditable(mysheet.WorksetId, Nothing) Then
                ' Sheets on a workset this session cannot edit are logged with the workset owner
                ' and are left unchanged.
                logStr &= "FAILED - Sheet " & Utils.wrap(mysheet.Name, False, False, ",") & " is not available to be editted. Owner is " & Utils.getWSOwnerbyId(mysheet.WorksetId, Nothing) & "}"
            Else
                Dim delayChanges As String = ""
                Dim vs As ViewSheet = mysheet
                Dim tbFam As FamilyInstance = Nothing
                ' Columns start at 1, so sheet name and number are also written back, through
                ' GetSetParVal using their header text as the parameter name. The title block is
                ' looked up only once per row, on the first TBlock column.
                For j = 1 To UBound(ArrLines, 2)
                    Dim headerName As String = ArrLines(0, j)
                    If headerName.ToLower.Contains("tblock:") Then
                        If tbFam Is Nothing Then tbFam = getTblockFamily(vs)
                        Dim myPar As String = ArrLines(0, j).Substring(ArrLines(0, j).IndexOf(":") + 1)
                        Dim hasChanged As Boolean = False
                        Utils.GetSetParVal(tbFam, myPar, ArrLines(i, j), False, Nothing, False, Nothing, False, -1, hasChanged, False, Nothing, False, False)
                        ' An entry is added only when hasChanged is True after the call, so
                        ' unchanged values leave no trace in the log.
                        If hasChanged Then delayChanges &= "-- Updated title Block" & myPar & "{" & ArrLines(i, j) & "}"
                    Else
                        Dim hasChanged As Boolean = False

                        Utils.GetSetParVal(vs, headerName, ArrLines(i, j), False, Nothing, False, Nothing, False, -1, hasChanged, False, Nothing, False, False)
                        If hasChanged Then delayChanges &= "-- Updated " & headerName & "{" & ArrLines(i, j) & "}"

                    End If

                Next
                ' The sheet name is logged only when at least one of its values changed.
                If Not String.IsNullOrWhiteSpace(delayChanges) Then
                    logStr &= "Updated " & vs.Name & "}" & delayChanges
                End If
                ' Counts every editable sheet that was processed, whether or not any value
                ' changed.
                updateCtr += 1
                System.Windows.Forms.Application.DoEvents()
                If Utils.Abort Then
                    myProg.Close()
                    Utils.Abort = False
                    Return False
                End If
            End If
        Next
        myProg.Close()
        ' Each entry in logStr ends with "}" and its changed value is wrapped in "{", which are
        ' the separators passed here; an empty log shows "No updates found".
        Utils.advancedErrorlogbox(logStr, "Sheet Import Log", "OK", "{", "}", "Info 1{Info 2{Info 3", False, "IMPORT EXPORT SHEETS", False, 2, 0, 0, "No updates found", False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)


        ' True only when every row has been processed; a bad header or a cancel returns False
        ' earlier.
        Return True
    End Function



End Class
