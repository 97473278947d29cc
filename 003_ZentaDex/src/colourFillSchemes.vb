' Lets the user pick colour fill schemes of the active document in a grid, then export the chosen
' ones with all their entries to a spreadsheet, or import a spreadsheet to create or update
' schemes. Execute stores the application and active document in shared fields and opens the form
' through main. main shows the dialog again after each export, and ends after an import, a cancel
' or any other closing control. The exported text uses "{" between columns and "}" at the end of
' each row: for each scheme, a header row and a value row from exportMainInfoForColorFillScheme,
' then an entry header and one row per entry from exportColFillSchemeEntriesAsString.
' applyStringToColorFillScheme reads that same layout back, finding or duplicating schemes through
' getAllColourFillSchemes and reconciling units through getUnitType.
#Region "Namespaces"
Imports System
Imports System.Collections.Generic
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.IFC
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports System.Windows.Controls
Imports System.Security.Cryptography
Imports System.Windows.Documents
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows.Media
Imports Microsoft.Office.Interop
Imports Autodesk.Revit.DB.ExtensibleStorage
#End Region

<Transaction(TransactionMode.Manual)> <Journaling(JournalingMode.NoCommandData)>
Public Class colourFillSchemes
    Implements IExternalCommand

    ''' <summary>
    ''' These are set by Execute on each run, before main is called.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Const colSep As String = ":"
    ''' <summary>
    ''' Always reports Succeeded, whether the user exported, imported or cancelled, and resets
    ''' batchMode to False after the form closes.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute

        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument

        Utils.myDocInit(commandData)

        main()

        Command.batchMode = False

        Return Result.Succeeded
    End Function


    Sub main()
        Dim frm As New colourFillSchemesForm

        ' Schemes with no entries are excluded, so the grid lists only schemes that have something
        ' to export.
        Dim CFSs = getAllColourFillSchemes(, , , , True)
        Dim CTR = 0
        ' With shortTitle the helper returns just "Category{Name{Title{Parameter}". Trimming the
        ' closing brace and splitting on "{" gives the four grid column headers.
        Dim baseStr = trimEnd(colourFillSchemes.exportMainInfoForColorFillScheme(Nothing, False, False, True), "}")

        Dim valstr As String = ""
        For Each CFS As ColorFillScheme In CFSs
            If CFS.GetEntries().Count = 0 Then Continue For
            valstr += exportMainInfoForColorFillScheme(CFS, True, True)

            CTR += 1
        Next
        ' The text is split into rows on "}" and into columns on "{", giving a 2-D array for the
        ' grid and its filters.
        Dim arrVals = Utils.stringToArray(valstr, False, "}", "{", -1, -1)

        formControls.dataGridViewStuffer(arrVals, frm.dgv, False, 64, False, baseStr.Split("{"c), False, False, False, False, Nothing, False)

        dgAddFilters.addFilters(frm.dgv, arrVals, False, True, 0, False)

        Dim dr As System.Windows.Forms.DialogResult
        Dim fName As String
        ' The loop shows the same form again after an export or an empty import file. An import, a
        ' cancel or any other closing control ends it.
        Do
            dr = frm.ShowDialog
            fName = frm.tbFile.Text
            If dr.Equals(System.Windows.Forms.DialogResult.OK) Then
                ' The control that has focus when the dialog closes tells which button was used.
                Select Case frm.ActiveControl.Name
                    Case frm.cmdExport.Name
                        Dim lst As New List(Of String)
                        Dim arr(,) As String
                        ' Selected rows come back in the same four-column layout, so columns 0 to
                        ' 3 hold category, name, title and parameter name.
                        formControls.dgvGetSelectedRows(frm.dgv, "}"c, "{"c, lst, arr)
                        Dim MYstr As String = ""
                        Dim exportCount As Integer = 0
                        For R = 0 To arr.GetUpperBound(0)
                            Dim thisCat As String = arr(R, 0)
                            Dim thisSName As String = arr(R, 1)
                            Dim thisTitle As String = arr(R, 2)
                            Dim thisParam As String = arr(R, 3)

                            ' A selected row is matched back to a scheme by name, title, category
                            ' name and parameter name. Only the first match with non-empty entries
                            ' is exported for each row.
                            For Each FP As ColorFillScheme In CFSs
                                If FP.GetEntries.Count = 0 Then Continue For

                                If FP.Name = thisSName AndAlso
                                FP.Title = thisTitle AndAlso
                                Utils.getBuiltInCategoryNameByID(FP.CategoryId.IntegerValue) = thisCat Then
                                    ' Negative parameter ids are built-in parameters and are
                                    ' compared by built-in name. Positive ids are looked up as
                                    ' elements, and a failed lookup skips that scheme instead of
                                    ' ending the export.
                                    If FP.ParameterDefinition.IntegerValue < 0 Then
                                        If Not thisParam = Utils.getBuiltInParameterNameByID(FP.ParameterDefinition.IntegerValue) Then Continue For
                                    Else
                                        Try
                                            If Not thisParam = myGetElement(FP.ParameterDefinition, Nothing).Name Then Continue For
                                        Catch ex As Exception
                                            Continue For
                                        End Try
                                    End If

                                    Dim FPx As ColorFillScheme = FP

                                    Dim thisEntries = FPx.GetEntries

                                    Dim MyStrMain As String = ""

                                    ' Without excTitle the full header row is put first, so every
                                    ' exported block carries its own "Category" header row, which
                                    ' the import uses to find where each block starts.
                                    MyStrMain += exportMainInfoForColorFillScheme(FPx)

                                    Dim myEntries As String = exportColFillSchemeEntriesAsString(FPx)

                                    If Not String.IsNullOrWhiteSpace(myEntries) Then
                                        MYstr += MyStrMain & myEntries
                                        exportCount += 1
                                        Exit For
                                    End If
                                End If
                            Next

                        Next
                        ' The whole selection is converted into one array, so the sheet holds the
                        ' blocks one after another.
                        Dim arrExp = Utils.stringToArray(MYstr, False, "}", "{", -1, -1)
                        Utils.ExcelWrite(fName, arrExp, Nothing, True, False, False, Nothing, False, False, True, Nothing, True, True, ":")

                        ' exportCount counts selected rows that found a matching scheme with
                        ' entries, not all selected rows.
                        MsgBox("Exported " & exportCount & " Color Fill Schemes")
                    Case frm.cmdImport.Name
                        ' An empty read returns to the dialog instead of ending the command.
                        Dim myArr(,) As String = Utils.ExcelRead(fName, 0, 0, False, -1, "", False, False, False, False, "Select Sheet")
                        If myArr Is Nothing OrElse myArr.Length = 0 Then
                            MsgBox("Nothing to import")
                            Continue Do
                        End If
                        Dim importString As String = applyStringToColorFillScheme(myArr)
                        ' The log text uses "{" between its two columns and "}" between messages,
                        ' which matches the two headers passed here.
                        Utils.advancedErrorlogbox(importString, "Colour Fill Schemes", "OK", "{", "}", "Inf 1{Inf 2", False, Nothing, False, 1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, True, Nothing, False, Nothing, False)
                        Exit Do
                    Case Else
                        Exit Do
                End Select

            Else
                Exit Do
            End If
        Loop

    End Sub
    ''' <summary>
    ''' There are three layouts. shortTitle returns only the short header. shortVals gives the
    ''' four-column value row used by the grid. Otherwise a nine-column value row follows the
    ''' matching nine-column header, unless excTitle drops the header. cfs may be Nothing only with
    ''' shortTitle, because every other path reads it.
    ''' </summary>
    Public Shared Function exportMainInfoForColorFillScheme(cfs As ColorFillScheme, Optional excTitle As Boolean = False, Optional shortVals As Boolean = False,
                                                            Optional shortTitle As Boolean = False) As String
        Dim myRet As String = ""
        Dim title = "Category{Name{Title{Parameter"
        If Not shortTitle Then
            title += "{Par Def Integer Value{CategoryID{By Range{Include Links{Unit ID}"
        Else
            title += "}"
        End If

        If Not excTitle Then myRet += title

        If shortTitle Then
            Return title
        End If

        ' The column order here must match indices 0 to 8, which applyStringToColorFillScheme
        ' reads from the row below each "Category" header.
        myRet &= Utils.getBuiltInCategoryNameByID(cfs.CategoryId.IntegerValue) & "{"
        myRet &= cfs.Name & "{" & cfs.Title & "{"
        myRet &= Utils.getBuiltInParameterNameByID(cfs.ParameterDefinition.IntegerValue)
        If shortVals Then
            Return myRet & "}"

        Else
            ' IsByRange and IsLinkedFilesIncluded are written with ToString as "True" or "False".
            ' The import turns them back into booleans with myasBoolean.
            myRet &= "{" & cfs.ParameterDefinition.IntegerValue & "{" & cfs.CategoryId.IntegerValue & "{" & cfs.IsByRange.ToString & "{" & cfs.IsLinkedFilesIncluded.ToString & "{"
            ' Only double-valued schemes have a unit. For others the row ends in an empty last
            ' column, for example "...{False{True{}".
            If Not getUnitType(cfs) Is Nothing Then
                myRet &= getUnitType(cfs).TypeId.ToString & "}"
            Else
                myRet &= "}"
            End If
            Return myRet

        End If

    End Function


    ''' <summary>
    ''' Returns the unit used to show values of a double scheme, or Nothing for any other storage
    ''' type. retPar receives the instance parameter used when units are project-controlled, and
    ''' usesDefault reports which branch ran. The import reads both when deciding how to change
    ''' units.
    ''' </summary>
    Public Shared Function getUnitType(cfs As ColorFillScheme, Optional ByRef retPar As Parameter = Nothing, Optional ByRef usesDefault As Boolean = False) As ForgeTypeId
        If Not cfs.StorageType.Equals(StorageType.Double) Then Return Nothing

        Dim myFormat = cfs.GetParameterFormatOptions(cfs.ParameterDefinition)

        Dim ret As ForgeTypeId = Nothing
        ' A scheme with its own format options reports their unit directly.
        If Not myFormat.UseDefault Then
            ret = myFormat.GetUnitTypeId
            ret.myForgeasOldString
            usesDefault = False
        Else
            ' Project-controlled units are read from the project's format options for the data
            ' type of the parameter on an instance of the category. catID holds the
            ' parameter definition id and paramID the category id.
            usesDefault = True
            Dim catID = cfs.ParameterDefinition
            Dim paramID = cfs.CategoryId
            Dim catLst = Utils.getAllofCategoryInstances(Utils.getCatbyID(CType(paramID.IntegerValue, BuiltInCategory), Nothing), False, Nothing, Nothing)
            If Not catLst Is Nothing AndAlso catLst.Count > 0 Then
                ' Built-in ids read the parameter by its built-in id. Other ids read it through
                ' the parameter element's definition. The first instance that has it is used.
                Dim myPar As Parameter = Nothing
                Dim parEl As ParameterElement = Nothing
                ' Only positive ids are looked up as parameter elements. A positive id that is not
                ' a ParameterElement, like any zero or negative id, is read below as a built-in
                ' parameter.
                If catID.IntegerValue > 0 Then parEl = TryCast(myGetElement(catID, Nothing), ParameterElement)
                For Each inst In catLst
                    If Not myPar Is Nothing Then Exit For
                    If parEl Is Nothing Then myPar = inst.Parameter(CType(catID.IntegerValue, BuiltInParameter)) Else myPar = inst.Parameter(parEl.GetDefinition)
                Next
                retPar = myPar
                ' When no instance carries the parameter, the data type comes from the parameter
                ' element's definition instead.
                Dim myForge = If(myPar Is Nothing, parEl.GetDefinition.GetDataType, myPar.Definition.GetDataType)

                myForge.myForgeasOldString

                ' The unit is taken from the project's format options for that data type.
                ret = MYactiveDoc.doc.GetUnits.GetFormatOptions(myForge).GetUnitTypeId
                ret.myForgeasOldString
            Else
                ' When the category has no instances, the project unit of the area spec is used.
                Dim myID As Object = New ForgeTypeId("autodesk.spec.aec:area-2.0.0")

                ret = MYactiveDoc.doc.GetUnits.GetFormatOptions(myID).GetUnitTypeId
                ret.myForgeasOldString
            End If
        End If

        Return ret
    End Function


    ''' <summary>
    ''' Returns Nothing when the scheme has no entries. Otherwise it returns the entry header row
    ''' followed by one eleven-column row per entry, in the order the import reads back: color, fill
    ''' pattern, in use, visible, storage type, caption, double, element id, integer, string,
    ''' element name.
    ''' </summary>
    Public Shared Function exportColFillSchemeEntriesAsString(cfs As ColorFillScheme) As String
        Dim entries = cfs.GetEntries
        If entries.Count = 0 Then Return Nothing
        ' The unit is read once per scheme and used for every entry's double value.
        Dim myUnits = getUnitType(cfs)
        Dim modEntriesbase As String = ""

        Dim myHeader As String = "Color{Fill Pattern{InUse{IsVisible{Storage Type{Caption{Double{ElementID{Integer{String{ElementID Name}"
        modEntriesbase = myHeader

        For Each CFSE As ColorFillSchemeEntry In entries
            ' Colour parts are joined with ":", the same separator the import passes to
            ' string2RevitColor.
            modEntriesbase &= mycolorstring(CFSE.Color, False, ":") & "{"

            ' The fill pattern is exported by name. The import looks it up by that name and falls
            ' back to a solid pattern.
            modEntriesbase &= myGetElement(CFSE.FillPatternId, Nothing).Name & "{"
            modEntriesbase &= CFSE.IsInUse.ToString & "{" & CFSE.IsVisible & "{" & CFSE.StorageType.ToString & "{" & CFSE.Caption & "{"

            ' elName stays "NA" for entries that are not ElementId-based, or when the referenced
            ' element is not found.
            Dim elName As String = "NA"

            If CFSE.StorageType.Equals(StorageType.ElementId) Then

                Dim testel = myGetElement(CFSE.GetElementIdValue, Nothing)

                If Not testel Is Nothing Then
                    elName = testel.myName
                End If
            End If

            Dim myDVAL As String = ""
            ' The double column stays empty unless the scheme itself stores doubles.
            If cfs.StorageType.Equals(StorageType.Double) Then
                ' Values at the extremes of Double are written unconverted rather than scaled by
                ' the unit factor. On import, an overflowing value is written back as the extreme
                ' of its sign, and an unparseable one as Double.MinValue.
                If nearlyequals(CFSE.GetDoubleValue, Double.MinValue, 0.00000001) Or nearlyequals(CFSE.GetDoubleValue, Double.MaxValue, 0.00000001) Then
                    myDVAL = CFSE.GetDoubleValue.ToString
                Else
                    ' Values are converted to the scheme's unit, so the sheet shows them as the
                    ' user sees them. For example, with a millimetre unit an internal value of 1.0
                    ' foot is written as 304.8.
                    myDVAL = UnitUtils.ConvertFromInternalUnits(CFSE.GetDoubleValue, myUnits)
                End If

            End If
            ' Several typed columns are filled per entry. The import uses only the one that its
            ' storage type column selects.
            modEntriesbase &= myDVAL & "{" & CFSE.GetElementIdValue.ToString & "{" & CFSE.GetIntegerValue.ToString & "{" & CFSE.GetStringValue

            ' The element name closes the row with "}", so each entry becomes exactly one row.
            modEntriesbase &= "{" & elName & "}"

        Next
        Return modEntriesbase
    End Function

    ''' <summary>
    ''' Expects the sheet layout written by the export: a row whose first cell is "category" (in any
    ''' case), its value row, an entry header row, then entry rows up to the next "category" row.
    ''' Returns a log in which "{" separates a message's two parts and "}" ends messages. Columns 4
    ''' and 5 of each value row must hold integers, because CInt throws on other text.
    ''' </summary>
    Public Shared Function applyStringToColorFillScheme(arr As String(,)) As String
        Dim myRStr As String = ""
        Dim BaseRows As New List(Of Integer)
        ' A first pass collects the start row of every block, so each block is then read from its
        ' own header.
        For R = 0 To arr.GetUpperBound(0)
            If arr(R, 0).ToLower = "category" Then
                BaseRows.Add(R)
            End If
        Next
        For I = 0 To BaseRows.Count - 1
            Dim myRow = BaseRows(I)

            Dim thisCat As String = arr(myRow + 1, 0)
            Dim thisSName As String = arr(myRow + 1, 1)
            Dim thisTitle As String = arr(myRow + 1, 2)
            Dim thisParamName As String = arr(myRow + 1, 3)
            Dim thisPDef As Integer = CInt(arr(myRow + 1, 4))
            Dim thisCat2 As Integer = CInt(arr(myRow + 1, 5))
            Dim thisRange As String = arr(myRow + 1, 6)
            Dim thisLinks As String = arr(myRow + 1, 7)
            Dim thisID As String = arr(myRow + 1, 8)

            ' The unit id from the sheet is used both to convert entry doubles to internal units
            ' and as the target when the scheme's units differ.
            Dim myForge As New ForgeTypeId(thisID)
            myRStr &= thisSName & " - " & thisTitle & " - " & thisCat & " - " & thisParamName & "{Importing / Updating}"

            ' Looks for an existing non-empty scheme with this name (case-insensitive), category
            ' and range setting. A new scheme is created only when none is found.
            Dim FoundFPs = getAllColourFillSchemes(, thisSName, thisCat2, thisRange, True)

            If FoundFPs.Count = 0 Then
                Utils.transStart("Create CFS " & thisSName, False)
                Try
                    ' The base for duplication is any scheme of the same category and range
                    ' setting. Failing that, the returnSomething fallback from
                    ' getAllColourFillSchemes is used.
                    FoundFPs = getAllColourFillSchemes(, , thisCat2, thisRange)
                    If FoundFPs.Count = 0 Then
                        FoundFPs = getAllColourFillSchemes(, , thisCat2, thisRange, , True)

                        If FoundFPs.Count = 0 Then
                            myRStr += "Unable to find base colour scheme to duplicate" & "{Aborted}"
                            Exit For
                        End If
                    End If
                    ' A blank name skips this check. A name with invalid characters ends
                    ' processing of this and all remaining blocks.
                    If Not String.IsNullOrWhiteSpace(thisSName) AndAlso Not NamingUtils.IsValidName(thisSName) Then
                        myRStr &= "FAILED: " & thisSName & "{Invalid name for Color Fill Scheme}"
                        Exit For
                    End If
                    ' While the base scheme rejects the name, "Temporary" is appended, so "Rooms"
                    ' may become "RoomsTemporary".
                    While Not FoundFPs.First.IsValidSchemeName(thisSName)
                        thisSName &= "Temporary"
                        myRStr &= "Invalid name for Color Fill Scheme. New Name{" & thisSName & "}"
                    End While

                    ' The duplicate is committed in its own transaction before the update
                    ' transaction opens. The list is then replaced so the update below works on
                    ' the new scheme.
                    Dim newID = FoundFPs.First.Duplicate(thisSName)
                    Utils.transStop(False, False, False)
                    FoundFPs.Clear()
                    FoundFPs.Add(TryCast(myGetElement(newID, Nothing), ColorFillScheme))
                    myRStr &= "-- Created new Color Fill Scheme" & "{" & thisSName & "}"
                Catch ex As Exception
                    myRStr &= "FAILED: " & thisSName & "{Unable to create New colour fill scheme" & "{" & thisSName & "}"
                    Exit For
                End Try
            End If

            If Not FoundFPs Is Nothing AndAlso FoundFPs.Count > 0 Then
                Dim FP = FoundFPs.First
                Utils.transStart("Updating CFS " & thisSName, False)
                myRStr &= "-- Applying values for" & "{" & thisSName & "}"
                With FP
                    .Title = thisTitle
                    ' An invalid parameter id skips the rest of this block, so neither units nor
                    ' entries are applied to this scheme.
                    If Not (.IsValidParameterDefinitionId(New ElementId(thisPDef))) Then
                        myRStr &= "FAILED: " & thisSName & "{Unable to use parameter{" & thisParamName & "}"
                        Continue For
                    Else
                        .ParameterDefinition = New ElementId(thisPDef)
                    End If
                    ' IsByRange is set only where the scheme allows range definition.
                    If FP.CanDefineByRange Then .IsByRange = myasBoolean(thisRange)
                    .IsLinkedFilesIncluded = myasBoolean(thisLinks)

                End With

                Dim retPar As Parameter = Nothing
                Dim usesDefault As Boolean = False
                ' The unit check runs after the parameter definition has changed, so it compares
                ' the units of the newly set parameter with the sheet's unit id.
                Dim myUnitCheck = getUnitType(FP, retPar, usesDefault)
                If Not myUnitCheck Is Nothing Then
                    If Not myUnitCheck.Equals(myForge) Then
                        myRStr &= "-- WARNING: Parameter Units differ{Attempting resolution}"
                        ' Project-controlled units are switched to custom parameter format options
                        ' holding the sheet's unit. Otherwise the scheme's own format options get
                        ' the new unit.
                        If usesDefault Then
                            Dim myFrmt = FP.GetParameterFormatOptions(FP.ParameterDefinition)
                            myFrmt.UseDefault = False
                            myFrmt.SetUnitTypeId(myForge)
                            FP.SetFormatOptions(myFrmt)
                            myRStr &= "-- WARNING: Applying custom units to Project Controlled Unit parameter{Possible unexpected results}"
                        Else

                            Dim frmt = FP.GetFormatOptions
                            frmt.SetUnitTypeId(myForge)
                            FP.SetFormatOptions(frmt)
                            myRStr &= "-- WARNING: Changed parameter units}"
                        End If
                    End If

                End If

                Dim newEnts As New List(Of ColorFillSchemeEntry)
                Dim nextCat As Boolean = False
                ' Entries start three rows below the header: the value row is at +1 and the entry
                ' header at +2. The row just before the next "category" header is the last one
                ' read for this block. Without another header, reading runs to the end of the
                ' array.
                For ii = myRow + 3 To arr.GetUpperBound(0)
                    If ii + 1 <= arr.GetUpperBound(0) AndAlso arr(ii + 1, 0).ToLower = "category" Then
                        nextCat = True
                    End If
                    Dim entCAT As String = arr(ii, 0)
                    Dim entV2 As String = arr(ii, 1)

                    Dim myFill As FillPatternElement = Utils.getsetFillPat(entV2, MYactiveDoc.doc)
                    If myFill Is Nothing Then
                        myRStr &= "-- WARNING: Fill Pattern does not exist{" & entV2 & "}"
                        myFill = Utils.getsetFillPat("solid", MYactiveDoc.doc)
                    End If

                    ' The column indices here mirror the export's entry header. Index 2 holds the
                    ' InUse text.
                    Dim entV3 As String = arr(ii, 2)
                    Dim entV4 As String = arr(ii, 3)
                    Dim entV5 As String = arr(ii, 4)
                    Dim entV6 As String = arr(ii, 5)
                    Dim entV7 As String = arr(ii, 6)
                    Dim entV8 As String = arr(ii, 7)
                    Dim entV9 As String = arr(ii, 8)
                    Dim entV10 As String = arr(ii, 9)
                    Dim myST As StorageType = Nothing
                    ' Any text other than these five leaves myST at its default value, which is
                    ' StorageType.None.
                    Select Case entV5.ToLower
                        Case "double" : myST = StorageType.Double
                        Case "elementid" : myST = StorageType.ElementId
                        Case "integer" : myST = StorageType.Integer
                        Case "none" : myST = StorageType.None
                        Case "string" : myST = StorageType.String
                    End Select

                    Dim myFPE As New ColorFillSchemeEntry(myST)
                    With myFPE
                        ' A blank caption cell keeps the entry's default caption.
                        If Not String.IsNullOrWhiteSpace(entV6) Then .Caption = entV6
                        .FillPatternId = myFill.Id
                        .IsVisible = myasBoolean(entV4)
                        .Color = Utils.string2RevitColor(entCAT, ":")
                        Select Case myST
                            Case StorageType.Double
                                Dim MYVal As Double = 0.0
                                Try
                                    ' Sheet values are in the sheet's unit. For example, 304.8
                                    ' with a millimetre unit is stored as 1.0 foot internally.
                                    MYVal = CDbl(entV7)
                                    .SetDoubleValue(UnitUtils.ConvertToInternalUnits(MYVal, myForge))
                                Catch oe As OverflowException
                                    MYVal = If(entV7.Trim.StartsWith("-"), Double.MinValue, Double.MaxValue)
                                    .SetDoubleValue(MYVal)
                                Catch ex As Exception
                                    MYVal = Double.MinValue
                                    .SetDoubleValue(MYVal)
                                    myRStr &= "-- WARNING: Invalid value{" & entV7 & "}"
                                End Try
                            ' The integer and element id columns go through CInt, so non-numeric
                            ' text there throws out of the import.
                            Case StorageType.Integer : .SetIntegerValue(CInt(entV9))
                            Case StorageType.ElementId : .SetElementIdValue(New ElementId(CInt(entV8)))
                            Case StorageType.String : .SetStringValue(entV10)
                        End Select

                    End With
                    newEnts.Add(myFPE)
                    If nextCat Then
                        nextCat = False
                        Exit For
                    End If
                Next
                ' All entries of a block are checked together and set in one call. An inconsistent
                ' set leaves the scheme's entries unchanged and skips this block's commit below.
                Dim entsCheck = FP.AreEntriesConsistentWithScheme(newEnts)
                If entsCheck.Equals(EntryAndSchemeConsistency.Consistent) Then
                    FP.SetEntries(newEnts)
                Else
                    myRStr &= "FAILED: " & thisSName & "{Entries cannot be used in this project}"
                    Continue For
                End If

                Utils.transStop(False, False, False)
            End If

        Next
        Utils.transStop(False, False, False)


        Return myRStr
    End Function
    ''' <summary>
    ''' This function is used to get all ColorFillScheme elements based on passed parameters (basically the base variables of the ColorFillScheme object)
    ''' </summary>
    ''' <param name="name">Optional string name of a specific ColorFillScheme - default = Nothing</param>
    ''' <param name="localDoc">Optional Document type - Default = MYactiveDoc.doc</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getAllColourFillSchemes(Optional localDoc As Document = Nothing, Optional name As String = Nothing, Optional catInt As Integer = -1, Optional rangeInt As String = "-1", Optional excludeNillEntryItems As Boolean = False, Optional returnSomething As Boolean = False) As List(Of ColorFillScheme)
        If localDoc Is Nothing Then localDoc = MYactiveDoc.doc

        ' A scheme is skipped when it has no entries (if those are excluded), belongs to another
        ' category (when catInt is not -1), or has a different range setting (when rangeInt is not
        ' "-1", read with myasBoolean). Names match case-insensitively.
        Dim filter As New ElementClassFilter(GetType(ColorFillScheme))
        Dim elements As IList(Of Element) = New FilteredElementCollector(localDoc).WherePasses(filter).ToElements()
        Dim MYRET As New List(Of ColorFillScheme)
        ' baseCFS starts as the first scheme collected. It moves to each later scheme that passes
        ' the category test and, separately, to each that passes the range test. It is returned
        ' only when returnSomething is set and nothing matched.
        Dim baseCFS As ColorFillScheme = elements.First
        For Each CFS As ColorFillScheme In elements
            If excludeNillEntryItems Then
                If CFS.GetEntries.Count = 0 Then Continue For
            End If
            If catInt <> -1 Then
                Dim myID As New ElementId(catInt)
                If Not myID.IntegerValue = CFS.CategoryId.IntegerValue Then Continue For
                baseCFS = CFS
            End If

            If rangeInt <> "-1" Then
                If CFS.IsByRange <> myasBoolean(rangeInt) Then Continue For
                baseCFS = CFS
            End If

            If Not name Is Nothing Then
                If CFS.Name.ToLower = name.ToLower Then
                    MYRET.Add(CFS)
                End If
            Else
                MYRET.Add(CFS)
            End If
        Next

        ' For example, with catInt and rangeInt set but no scheme of that category with that range
        ' setting, the result is the last scanned scheme of that category, even though its range
        ' setting differs.
        If returnSomething AndAlso MYRET.Count = 0 Then
            MYRET.Add(baseCFS)
        End If

        Return MYRET
    End Function

End Class
