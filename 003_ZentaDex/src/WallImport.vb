' Exports Revit wall types to a spreadsheet and imports them back, creating, deleting or updating
' types and their compound-structure layers. Execute stores the active document in the shared mdoc
' field, runs a license check, then hands control to newImportExportWalls. That method loops on a
' dialog: each OK either calls ExportWalls or runs the import inline. ExportWalls writes one
' header-plus-rows block per chosen wall kind. The import walks those rows inside one transaction
' and builds a "{"/"}" delimited log that is shown at the end. mdoc, and csvfile for export, must
' be set before the export or import code runs.
#Region "Namespaces"
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports DB = Autodesk.Revit.DB
Imports System
Imports System.Collections
Imports System.Collections.Generic

Imports UI = Autodesk.Revit.UI
Imports System.Data.SqlClient
Imports System.Management
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Runtime.InteropServices
#End Region ' Namespaces


''' <summary>
''' Manual transaction mode means Revit opens no transaction for this command, so the import opens
''' and closes its own with transStart and transStop around every document change.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)> _
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)> _
Public Class WallImport : Implements IExternalCommand
    ''' <summary>
    ''' Set by Execute and read by the export, the import and every helper call that takes a
    ''' document, so it must be assigned before newImportExportWalls runs.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' Holds the file box text from the last OK of the dialog; ExportWalls reads it instead of
    ''' taking a parameter.
    ''' </summary>
    Public Shared csvfile As String
    Public Shared slist As SortedList = New SortedList()


    ''' <summary>
    ''' The shared mdoc is set before myDocInit and the license check because newImportExportWalls,
    ''' called last, works only through that field and not through the local doc.
    ''' </summary>
    Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute

        Dim app = commandData.Application.Application
        Dim doc = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument

        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        newImportExportWalls()
    End Function

    ''' <summary>
    ''' Each OK of the dialog runs one export or one import, and then the dialog shows again;
    ''' closing it any other way ends the loop. The Return statements for a bad first heading or a
    ''' locked workset leave the whole loop, not just that run.
    ''' </summary>
    Public Shared Sub newImportExportWalls()
        Dim ipef As New ImpExpMatWallLineForm("Wall")
        ipef.grpWalls.Visible = True
        ipef.Text = "Import / Export Walls"
        Dim defDelete As Integer = 0

        While ipef.ShowDialog = Windows.Forms.DialogResult.OK

            csvfile = ipef.tbFile.Text

            ' The button that closed the dialog is judged by the focused control's name, so any
            ' control other than cmdExport leads to an import.
            If ipef.ActiveControl.Name = "cmdExport" Then
                ExportWalls(ipef.cbBasic.Checked, ipef.cbCwall.Checked, ipef.cbStack.Checked)
            Else
                'Import
                Dim ES As String = ipef.tbFile.Text
                Dim dataArray As String(,)
                Dim Formatrow As String = ""
                Dim errorText As String
                Dim Log As String

                Dim prog As ProgressForm
                Dim headrow As Integer


                'Try and read the data
                Try
                    ' A read failure silently redisplays the dialog, and dataArray is never used
                    ' unset.
                    dataArray = ExcelRead(ES, 0, 0, False, -1, "", False, False, False, False, "Select Sheet")
                Catch ex As Exception
                    Continue While
                End Try


                defDelete = 0


                'Check that the first column is the name
                If LCase(dataArray(0, 0)) <> "name" Then
                    MsgBox("First column must be called Name")
                    Return
                End If
                'Check workset 'Wall Types' is editable.
                If getWSIsEditable("Wall Types", False, Nothing) <> "True" Then
                    MsgBox("Wall Types workset is not available for editting. Currently owned by " & getWSIsEditable("Wall Types", True, Nothing))
                    Return
                End If
                'cache the wall types
                myGetWallTypes(mdoc.Document, False)

                errorText = ""
                Log = ""

                ' Steps are counted from the row upper bound, and header rows inside the sheet do
                ' not step the bar.
                prog = Utils.progressBar(dataArray.GetUpperBound(0), "Importing Walls", True)
                headrow = 0

                Dim paramChanged As Boolean = False

                ' All rows run in one transaction. It is stopped after the last row, or at
                ' nextWType on abort or a missing material. A row that throws ends the import
                ' there: its failure is logged and the transaction stopped as after the last row.
                transStart("Updating Wall Types", False)
                'Walls
                Try
                ' Row 0 is the first header, so data starts at row 1. A row whose Name cell is
                ' "name" marks the header of a later block, and headrow moves there so the rows
                ' that follow read headings from their own block.
                For i = 1 To UBound(dataArray)
                    Dim wtName As String = dataArray(i, 0)
                    If wtName.ToLower = "name" Then
                        headrow = i
                    Else
                        prog.pBar.PerformStep()
                        prog.label.Text = wtName
                        Formatrow &= "Wall Name is " & wtName & vbCrLf
                        Log = ""

                        'Check for Delete
                        If ipef.cbDelete.Checked AndAlso dataArray.GetUpperBound(1) >= 2 AndAlso (dataArray(i, 2) = "1" Or dataArray(i, 2).ToLower = "true" Or dataArray(i, 2).ToLower.Contains("y")) Then
                            'Option to Delete is checked AND Template has the 'Delete' parameter AND this item is to be deleted...
                            Dim wt = getsetWallType(wtName, mdoc.Document, False, WallKind.Basic, True)
                            ' Reached only when the Delete option is ticked, the sheet has a third
                            ' column, and that cell is "1", "true" or any text containing "y",
                            ' such as "yes". A name with no matching type is skipped and nothing
                            ' is logged.
                            If wt IsNot Nothing Then
                                Dim elid As ElementId = wt.Id
                                ' Deletion happens inside the open transaction, so it is kept or
                                ' undone together with all other rows when the transaction is
                                ' stopped.
                                mdoc.Document.Delete(elid)
                                defDelete += 1
                                Formatrow += "-- Deleted " & wtName & vbCrLf
                                Log += "-- Deleted" & "}"
                                errorText += ("Wall Type " & wtName & "{" & Log)
                            End If
                            ' A row marked for deletion is neither updated nor added.
                            Continue For
                        End If

                        ' Looked up without creating; Nothing here means no wall type has this
                        ' name yet.
                        Dim wt2 As WallType = getsetWallType(wtName, mdoc.Document, False, WallKind.Basic, True)

                        Dim kindOK As Boolean = False
                        Dim defLayers As List(Of DB.CompoundStructureLayer) = New List(Of CompoundStructureLayer)
                        Dim newLayer As CompoundStructureLayer
                        'Create the default layer
                        If wt2 Is Nothing Then ' look for kind
                            ' New names are ignored silently unless the Add option is ticked.
                            If Not ipef.cbAdd.Checked Then Continue For
                            Dim kindPos As Integer 'position of the kind column in dataArray array
                            ' The Kind column is found in the current header row. If no heading is
                            ' "kind", kindPos stays 0 and the Name cell is matched below, which
                            ' leaves Basic unless the name itself is one of the four kind words.
                            For k = 1 To UBound(dataArray, 2)
                                If dataArray(headrow, k).ToLower = "kind" Then
                                    kindPos = k
                                    Exit For
                                End If
                            Next
                            'get here, you have the kind specified in the database
                            Dim kind As Autodesk.Revit.DB.WallKind = WallKind.Basic
                            ' Matching ignores case; any other text keeps the Basic default.
                            Select Case dataArray(i, kindPos).ToLower
                                Case "basic"
                                    kind = WallKind.Basic
                                Case "stacked"
                                    kind = WallKind.Stacked
                                Case "curtain"
                                    kind = WallKind.Curtain
                                Case "unknown"
                                    kind = WallKind.Unknown
                            End Select

                            ' The type that getsetWallType returns for the kind is duplicated
                            ' under the row's name. The ?. operator yields Nothing when no type is
                            ' found, and the row is then logged and skipped.
                            wt2 = getsetWallType(wtName, mdoc.Document, True, kind, True)?.Duplicate(wtName)
                            If wt2 Is Nothing Then
                                Log += "-- Unable to create}" & "No existing wall of this kind}"
                                errorText += Log
                                Continue For
                            End If
                            Log += "Created Wall Type{" & wtName & "}"
                            ' kindOK marks a newly created type so that its layer block starts
                            ' from defLayers rather than from the layers of the duplicated type.
                            kindOK = True
                            ' The default layer is 0.2 in Revit internal units (feet), about 61
                            ' mm. It uses the material of the duplicated type's first layer. A
                            ' curtain or stacked type has no layers and gets none.
                            If wt2.GetCompoundStructure IsNot Nothing Then
                                newLayer = New CompoundStructureLayer(0.2, MaterialFunctionAssignment.Structure, wt2.GetCompoundStructure.GetLayers.First.MaterialId)
                                defLayers.Add(newLayer)
                            End If
                        End If

                        'Update - keep it disconnected from the create process to avoid duplication of code.
                        Formatrow += "-- Updating values for " & wtName & vbCrLf

                        ' Columns are visited in sheet order from column 1, so the Name column is
                        ' never treated as a parameter. Each column is either the start of the
                        ' layer block, the coarse fill pattern, or a plain parameter.
                        For j = 1 To UBound(dataArray, 2)
                            Dim e = dataArray(headrow, j)
                            Dim v As String = dataArray(i, j)

                            ' The layer block starts at the first column whose heading begins with
                            ' "layer" (any case) and whose cell is not empty. If the first
                            ' material cell is blank, every layer column falls through to the
                            ' plain-parameter branch instead.
                            If InStr(LCase(e), "layer") = 1 And v <> "" Then
                                'layers are formatted in 'Layer1Material Name' headings
                                Dim layercol = j ' first column with this layer title
                                Dim cs As CompoundStructure = wt2.GetCompoundStructure
                                If cs Is Nothing Then
                                    'stop - cannot alter layers of this wall type.
                                    Log += "-- Cannot modify layers of this walltype}"
                                    ' Moving j to the last column makes this the last pass of the
                                    ' column loop for the row. Columns after a layer block are
                                    ' therefore never read, and layer columns must come last.
                                    j = UBound(dataArray, 2)
                                    Continue For
                                End If
                                Dim firstCoreLayer = -1
                                Dim lastCoreLayer = -1


                                ' First build the layers for this wall type
                                Dim lc As IList(Of CompoundStructureLayer) = cs.GetLayers
                                'Use the defaults if the wall type doesn't exist
                                If kindOK Then
                                    ' For a new type, the default list (one layer, or none)
                                    ' replaces the duplicate's layers, so sheet layers are applied
                                    ' to that list.
                                    lc = defLayers
                                    cs.SetLayers(lc)
                                End If

                                Dim layernum As Integer
                                Dim ln As Integer = 0
                                ' The block consumes every remaining column, so j is moved to the
                                ' end and the column loop finishes once the block is done.
                                j = UBound(dataArray, 2)
                                ' Each layer takes a group of six columns. The loop stops at the
                                ' first heading without "layer" or the first blank material cell.
                                ' A blank cell therefore ends the list, and any further existing
                                ' layers are removed further down.
                                Do While dataArray(headrow, layercol).ToLower.Contains("layer") And Not String.IsNullOrWhiteSpace(dataArray(i, layercol))

                                    ' Only the sixth character of the heading is read as the layer
                                    ' number: "Layer3Material Name" gives "3", so layernum is 2.
                                    ' This handles headings Layer1 to Layer9; export writes Layer1
                                    ' to Layer8.
                                    layernum = CInt(Mid(dataArray(headrow, layercol), 6, 1)) - 1
                                    Dim value = dataArray(i, layercol)

                                    Dim m As ElementId
                                    ' Only the exact text written by export maps to
                                    ' InvalidElementId, which means the layer uses the category
                                    ' material.
                                    If value.Equals("<By Category>") Then
                                        m = ElementId.InvalidElementId
                                    Else
                                        ' A material name that cannot be found jumps to nextWType,
                                        ' which ends the whole import there rather than just this
                                        ' row.
                                        Dim mm As Material = getsetMat(value, MYactiveDoc.doc, False)
                                        If mm IsNot Nothing Then
                                            m = mm.Id
                                        Else
                                            Log += "-- Use of Non existent material{" & value & "{" & "Create material and try again.}"
                                            GoTo nextWType
                                        End If
                                    End If
                                    ' These offsets follow the export group order: +1 Function, +2
                                    ' Thickness, +3 Material Code (read only on export), +4 IsCore
                                    ' and +5 Wraps. The variable named wrap therefore holds the
                                    ' IsCore cell, and cf holds the Wraps cell.
                                    Dim func As String = dataArray(i, layercol + 1)
                                    Dim ItemThickness As String = dataArray(i, layercol + 2)
                                    Dim mcode As String = dataArray(i, layercol + 3)
                                    Dim wrap As String = dataArray(i, layercol + 4)
                                    Dim cf As String = dataArray(i, layercol + 5)

                                    ' The core runs from the first to the last layer whose IsCore
                                    ' cell is true. Layers between them count as core even if
                                    ' their own flag is false: flags on Layer2 and Layer4 give
                                    ' core indices 1 to 3.
                                    If isTrue(wrap) Then
                                        If firstCoreLayer = -1 Then
                                            firstCoreLayer = layernum
                                            lastCoreLayer = layernum
                                        Else
                                            lastCoreLayer = layernum
                                        End If
                                    End If


                                    Dim func2 As MaterialFunctionAssignment
                                    ' Names must match the enum names exactly, in the same case as
                                    ' export writes them; any other text becomes None.
                                    Select Case func
                                        Case "Finish1"
                                            func2 = MaterialFunctionAssignment.Finish1
                                        Case "Finish2"
                                            func2 = MaterialFunctionAssignment.Finish2
                                        Case "Substrate"
                                            func2 = MaterialFunctionAssignment.Substrate
                                        Case "Membrane"
                                            func2 = MaterialFunctionAssignment.Membrane
                                        Case "Structure"
                                            func2 = MaterialFunctionAssignment.Structure
                                        Case "StructuralDeck"
                                            func2 = MaterialFunctionAssignment.StructuralDeck
                                        Case "Insulation"
                                            func2 = MaterialFunctionAssignment.Insulation
                                        Case "None"
                                            func2 = MaterialFunctionAssignment.None
                                        Case Else
                                            func2 = MaterialFunctionAssignment.None    'set this as this else raises undefined warning
                                    End Select
                                    ' The thickness text is converted from project units to Revit
                                    ' internal units (feet) before it is compared or assigned.
                                    Dim thick As Double = unitsProjtoNative(ItemThickness, Nothing)

                                    ' A layer number beyond the current list appends a new layer
                                    ' at the end, whatever its number. A gap such as Layer1
                                    ' followed by Layer3 on a one-layer type therefore becomes
                                    ' layer 2.
                                    If lc.Count < layernum + 1 Then        ' Add a layer
                                        lc.Add(New CompoundStructureLayer(thick, func2, m))

                                        Log += "-- Layer Added}"
                                    Else    'change the values to the datasheet values
                                        ' Functions are compared by enum name, so an unchanged
                                        ' function logs nothing.
                                        If Not lc(layernum).Function.ToString.Equals(func2.ToString) Then
                                            lc(layernum).Function = func2
                                            Log += "-- Layer " & layernum + 1 & " Function updated{" & func & "}"
                                        End If
                                        'only update width if does not match, thickness is important so that walls match geometry, unlike functions where we can adjust by .001
                                        If thick <> 0 AndAlso Math.Abs(lc.ElementAt(layernum).Width - thick) > 0.0001 Then
                                            lc(layernum).Width = thick
                                            Log += "-- Layer " & layernum + 1 & " Width updated{" & ItemThickness & "}"
                                        End If
                                        ' Materials are compared by integer id; a "<By Category>"
                                        ' cell compares as the invalid id.
                                        If lc(layernum).MaterialId.IntegerValue <> m.IntegerValue Then
                                            lc(layernum).MaterialId = m
                                            Log += "-- Layer " & layernum + 1 & " Material updated{" & value & "}"
                                        End If
                                        Dim lb = lc(layernum).LayerCapFlag
                                        ' LayerCapFlag is a Boolean, so its text "True" or "False"
                                        ' is compared with the Wraps cell. The cell must match
                                        ' that case exactly to avoid a rewrite, and it is
                                        ' converted implicitly to Boolean when assigned.
                                        If lb.ToString <> cf Then
                                            lc(layernum).LayerCapFlag = cf
                                            Log += "-- Layer " & layernum + 1 & " Wrapping updated - May FAIL{" & cf & "}"
                                        End If

                                    End If 'lc.count

                                    ' ln counts the layer groups read, and the trailing-layer
                                    ' removal below uses it as the target layer count.
                                    layercol += 6
                                    ln += 1       'next layer

                                    ' The loop stops before a next group would start at or beyond
                                    ' the last column index, so the index is never read out of
                                    ' range.
                                    If layercol >= dataArray.GetUpperBound(1) Then Exit Do

                                Loop 'Next layer column

                                'Remember the structural material layer
                                Dim sml = myParameter(wt2, "Structural Material").AsElementId()

                                'Remove Trailing Layers
                                Do While (lc.Count > ln)
                                    ' Layers beyond ln are removed from the end. A last layer
                                    ' holding the Structural Material is removed only if an
                                    ' earlier layer uses the same material; otherwise removal
                                    ' stops and the remaining extra layers stay.
                                    If lc(lc.Count - 1).MaterialId = sml Then
                                        'cannot remove structural material location!
                                        'check whether this is isStructural.
                                        Dim ok As Boolean = False
                                        For l = 0 To lc.Count - 2
                                            If lc(l).MaterialId = sml Then ok = True
                                        Next
                                        If Not ok Then
                                            Log += "-- Layer removal FAILED{Cannot remove Structural Material Layer}"
                                            Exit Do
                                        End If
                                        lc.RemoveAt(lc.Count - 1)
                                        Log += "-- Layer removed}"
                                    Else
                                        lc.RemoveAt(lc.Count - 1)
                                        Log += "-- Layer removed}"
                                    End If

                                Loop

                                'Check Core Boundaries in the template.
                                Dim corechanged As Boolean = False
                                ' The exterior shell count equals the number of layers before the
                                ' first core layer. When no layer is flagged as core,
                                ' firstCoreLayer is -1, which never equals a count, so the
                                ' structure is always rewritten.
                                If cs.GetNumberOfShellLayers(ShellLayerType.Exterior) <> firstCoreLayer Then corechanged = True
                                ' Interior shell count is the number of layers after the last core
                                ' layer. For example, with 5 layers and core flagged on layers 2
                                ' and 4, firstCoreLayer = 1 and lastCoreLayer = 3. That gives 1
                                ' exterior and 5 - 1 - 3 = 1 interior shell layer.
                                If cs.GetNumberOfShellLayers(ShellLayerType.Interior) <> lc.Count - 1 - lastCoreLayer Then corechanged = True
                                If corechanged Then
                                    Log += "-- Core boundary changed}"
                                End If

                                'test for equality and migrate if not.
                                If Not compareLayers(lc, cs.GetLayers) Or corechanged Then
                                    'transfer the layers - should be the same now except for core boundary - deal with that and do a final check for equality.
                                    cs.SetLayers(lc)
                                    ' If no layer is marked as core, the whole wall is treated as
                                    ' core. With 4 layers this gives 0 exterior and 4 - 1 - 3 = 0
                                    ' interior shell layers.
                                    If firstCoreLayer = -1 Then firstCoreLayer = 0
                                    If lastCoreLayer = -1 Then lastCoreLayer = lc.Count - 1
                                    cs.SetNumberOfShellLayers(ShellLayerType.Exterior, firstCoreLayer)
                                    cs.SetNumberOfShellLayers(ShellLayerType.Interior, lc.Count - 1 - lastCoreLayer)

                                    Dim errortext1 As IDictionary(Of Integer, CompoundStructureError)
                                    Dim errortext2 As IDictionary(Of Integer, Integer)
                                    ' If the edited structure is not valid, each error is logged
                                    ' and Continue For ends the column loop, since j is already at
                                    ' the last column. SetCompoundStructure is not called, so the
                                    ' type's layers stay as they were.
                                    If Not cs.IsValid(MYactiveDoc.doc, errortext1, errortext2) Then
                                        ' distinguish warnings from (more severe) errors to inform the user
                                        Dim errorkeys As ICollection(Of Integer) = errortext1.Keys()
                                        For j2 = 0 To errorkeys.Count() - 1
                                            Log += "-- Error in import data{" & errortext1.Item(errorkeys.ElementAt(j2)).ToString + "}"
                                        Next
                                        Continue For
                                    Else
                                        ' This is the only place the edited layers and core
                                        ' boundaries are written back to the wall type.
                                        wt2.SetCompoundStructure(cs)
                                    End If
                                End If
                            ElseIf InStr(e, "Coarse Scale Fill Pattern") > 0 Then
                                ' A wall type without this parameter skips the column silently.
                                If Not chkParExists(wt2, "Coarse Scale Fill Pattern") Then Continue For
                                If Not String.IsNullOrWhiteSpace(dataArray(i, j)) Then
                                    Try
                                        ' The pattern is looked up by the name that export writes,
                                        ' so a cell from an export round-trips to the same
                                        ' pattern.
                                        Dim fp As Autodesk.Revit.DB.FillPatternElement = getFillPatternElementByName(dataArray(i, j), mdoc.Document, False, CType(2, FillPatternTarget), False, False)
                                        If fp IsNot Nothing Then
                                            ' The parameter is only set when the pattern differs,
                                            ' so an unchanged cell adds nothing to the log.
                                            If Not wt2.myParameter("Coarse Scale Fill Pattern").AsElementId.Equals(fp.Id) Then
                                                wt2.myParameter("Coarse Scale Fill Pattern").Set(fp.Id)
                                                Log += "-- Coarse Scale Fill Pattern changed{" & dataArray(i, j) & "}"
                                            End If
                                        Else
                                            Log += "-- Fill Pattern not found{" & dataArray(i, j) & "}"
                                        End If
                                    Catch ex As Exception
                                        Log += "-- Fill pattern set FAILED{" & dataArray(i, j) & "}"
                                        ' On failure the column is logged and skipped, and the
                                        ' counter step at the end of the column loop does not run.
                                        Continue For
                                    End Try
                                Else
                                    Try
                                        ' A blank cell clears the pattern to none, and this is
                                        ' logged only if one was set before.
                                        If wt2.myParameter("Coarse Scale Fill Pattern").AsElementId <> ElementId.InvalidElementId Then
                                            wt2.myParameter("Coarse Scale Fill Pattern").Set(ElementId.InvalidElementId)
                                            Log += "-- Coarse Scale Fill Pattern changed{Nothing}"
                                        End If
                                    Catch ex As Exception
                                        Log += "-- Coarse Scale Fill Pattern change FAILED changing to nothing. {Nothing}"
                                        Continue For
                                    End Try

                                End If

                            Else
                                ' Every other heading, including the Kind, Delete and Rename
                                ' columns, is passed to GetSetParVal as a parameter name with the
                                ' cell value. The paramChanged flag after the call decides whether
                                ' the change is logged.
                                Dim act2 = GetSetParVal(wt2, e, dataArray(i, j), False, mdoc.Document, False, Nothing, False, -1, paramChanged, False, Nothing, False, False)
                                If paramChanged Then Log = Log & "-- Updated " & e & "{" & dataArray(i, j) & "}"

                            End If
                            defDelete += 1
                        Next j

                        ' DoEvents lets the progress form repaint and lets its cancel set Abort,
                        ' which is checked once per row.
                        System.Windows.Forms.Application.DoEvents()
                        If Abort Then
nextWType:
                            ' Reached on cancel or on a missing material. The transaction is
                            ' stopped, the progress form closed and Abort cleared so the next run
                            ' starts fresh, and any rows left are not read.
                            transStop(True, False, False)
                            prog.Close()
                            Abort = False
                            errorText += Log
                            GoTo showLog
                        End If
                        ' A row that changed nothing is still reported, so every processed row
                        ' appears in the log.
                        If String.IsNullOrWhiteSpace(Log) Then
                            errorText += ("Wall Type " & wtName & "{Nothing to do}")
                        Else
                            errorText += ("Wall Type " & wtName & " Updated}" & Log)
                            Log = ""
                        End If
                    End If ' not wtName.tolower = "name"
                Next 'next dataArray row	1 To ubound(dataarray)
                Catch ex As Exception
                    ' Any exception from a row ends the import. The partial log of that row is
                    ' kept with the message, and the code then falls through to the same transStop
                    ' as a normal finish.
                    errorText += Log & "-- Import FAILED{" & ex.Message & "}"
                End Try
                transStop(True, False, False)
                prog.Close()

showLog:
                ' errorText is empty only when every data row was skipped, for example new names
                ' with Add unticked or deletions of names not found.
                If String.IsNullOrWhiteSpace(errorText) Then
                    MsgBox("Nothing to update")
                Else
                    ' The "{" and "}" passed here are the same separators the import writes into
                    ' errorText, so each entry is split into its columns.
                    advancedErrorlogbox(errorText, "Wall Type Update Log", "OK", "{", "}", "Info 1{Info 2{Info 3", False, "IMPORT EXPORT WALLS", False, 2.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
                End If


            End If
        End While
    End Sub
    ''' <summary>
    ''' Layers are compared position by position, including an exact Width match with no tolerance,
    ''' unlike the 0.0001 tolerance used when reading the sheet. A Nothing list returns False, so
    ''' the caller rewrites the structure.
    ''' </summary>
    Public Shared Function compareLayers(l1 As List(Of CompoundStructureLayer), l2 As List(Of CompoundStructureLayer)) As Boolean
        'Returns True if these two layer lists are identical.
        If l1 Is Nothing OrElse l2 Is Nothing Then Return False
        If l1.Count <> l2.Count Then Return False
        For i = 0 To l1.Count - 1
            Dim layer1 As CompoundStructureLayer = l1(i)
            Dim layer2 As CompoundStructureLayer = l2(i)

            If Not layer1.Function.Equals(layer2.Function) Then Return False
            If Not layer1.MaterialId.Equals(layer2.MaterialId) Then Return False
            If Not layer1.Width.Equals(layer2.Width) Then Return False
            If Not layer1.LayerCapFlag.Equals(layer2.LayerCapFlag) Then Return False
        Next
        Return True
    End Function


    ''' <summary>
    ''' Sums every layer width in internal units. If the type has no compound structure, the
    ''' exception is swallowed and 0 is returned; a failure part-way returns the sum so far.
    ''' </summary>
    Public Shared Function calcWallThickness(wtype As WallType) As Double
        calcWallThickness = 0.0#
        Try
            For i2 = 0 To wtype.GetCompoundStructure.GetLayers.Count - 1
                calcWallThickness += wtype.GetCompoundStructure.GetLayers(i2).Width

            Next
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Writes one block per requested kind (Basic, Curtain, Stacked) that the document has wall
    ''' types of, each with its own header row.
    ''' The import relies on these repeated Name rows to re-read headings.
    ''' </summary>
    Shared Sub ExportWalls(basic As Boolean, cwall As Boolean, stacked As Boolean)

        ' ":" is only passed to ExcelWrite; heading cells are built and split with "{".
        Dim ddoc = mdoc.Document
        Dim delim = ":"

        ' Quotes around the dialog path are stripped, and the export stops without writing if
        ' fileOverwrite returns False.
        Dim fName = stripQuote(csvfile)


        'Overwrite?
        If Not fileOverwrite(fName, True, True) Then Return
        Dim headers As String
        Dim currentFrow(1500) As String
        Dim fileRowIndex As Integer = 0
        Dim allData(,) As String


        Dim walltype As Autodesk.Revit.DB.WallType

        ' The sorted collection is walked once for each chosen kind, so the rows within a block
        ' follow its key order.
        Dim allTypes = myGetSortedWallTypes(mdoc.Document, True)
        headers = ""
        Dim aa As WallKind = Nothing
        'Process each requested wall kind in turn - basic, curtain, then stacked

        For kindctr = 0 To 2
            Select Case kindctr
                Case 0
                    If Not basic Then Continue For
                    aa = WallKind.Basic
                Case 1
                    If Not cwall Then Continue For
                    aa = WallKind.Curtain
                Case 2
                    If Not stacked Then Continue For
                    aa = WallKind.Stacked
            End Select


            ' create header row

            Dim rowIndex As Integer = 0
            Dim CS As SortedList(Of String, String) = Nothing
            ' Headings come from the parameters of the first type of this kind only, and all types
            ' of the kind are exported against that list. A kind with no types produces no block,
            ' not even a header.
            For Each wt In allTypes.Values
                If aa = wt.Kind Then
                    CS = ListPars(wt.Parameters, "", False, False, False, Nothing, ",", False, vbCrLf, True, Nothing, False)
                    Exit For
                End If
            Next
            If CS Is Nothing Then Continue For

            Dim allHeadings As New List(Of String)
            For Each k In CS.Keys
                ' Headings containing Category or Type Name, along with the four fixed names, are
                ' dropped so they are not written or re-imported as parameters.
                If k.Contains("Category") Then allHeadings.Add(k)
                If k.Contains("Type Name") Then allHeadings.Add(k)

            Next

            allHeadings.Add("Structure")
            allHeadings.Add("Type Image")
            allHeadings.Add("Family Name")
            allHeadings.Add("Design Option")

            For Each ah In allHeadings
                If CS.ContainsKey(ah) Then CS.Remove(ah)
            Next

            'Add headers for layers
            Dim delim2 = "{"
            ' These four fixed columns give data cells at columns 0 to 3; Rename is left blank by
            ' the nvals += 2 step further down.
            headers = "Name{Kind{Delete (1 for Delete){Rename{"

            For i = 0 To CS.Count - 1
                headers &= CS.ElementAt(i).Key & "{"
            Next


            ' Only Basic blocks get eight groups of six layer columns, in the order the import
            ' reads them by offset.
            If aa = WallKind.Basic Then
                For i = 1 To 8
                    Dim title As String = "Layer" & i.ToString
                    headers &= title & "Material Name" & delim2
                    headers &= title & "Function" & delim2
                    headers &= title & "Thickness" & delim2
                    headers &= title & "Material Code(RO)" & delim2
                    headers &= title & "IsCore" & delim2
                    headers &= title & "Wraps" & delim2

                Next
            End If

            'eliminate any beginning or trailing quotes.
            headers = headers.Replace("""", "" & "")

            ' headers ends with "{", so the split adds an empty last element and the header row
            ' has one blank trailing cell.
            Dim headrec = headers.Split(delim2)
            currentFrow(fileRowIndex) = headers
            fileRowIndex += 1


            '
            'Start loop through all wall types
            '

            Dim nvals As Integer

            'Step through each Row and add a column for each parameter in the list.
            Dim matret(allTypes.Count, headrec.Count() + CS.Count + 5) As String

            Dim prog As ProgressForm = Utils.progressBar(allTypes.Count, "Export Walls", True)

            ' Every wall type is visited for each kind. Types of another kind write nothing and do
            ' not advance rowIndex, so unused rows of matret are left empty.
            For iii = 0 To allTypes.Count - 1
                prog.pBar.PerformStep()
                prog.label.Text = CType(allTypes.ElementAt(iii).Value, ElementType).Name
                nvals = 0
                walltype = allTypes.ElementAt(iii).Value


                'Only process walls of the requested type.
                If walltype.Kind = aa Then
                    'This is now from listpars
                    matret(rowIndex, nvals) = CType(walltype, ElementType).Name
                    nvals += 1
                    matret(rowIndex, nvals) = walltype.Kind.ToString

                    nvals += 1
                    'for delete
                    matret(rowIndex, nvals) = "0"
                    ' Skipping a column keeps column 3 (Rename) empty for the user to fill in.
                    nvals += 2 'for rename

                    'Step through the sortedlist and use getparval to get a string for each parameter in the list

                    For ii = 0 To CS.Count - 1
                        Dim k = CS.ElementAt(ii).Key
                        If k.Equals("Coarse Scale Fill Pattern") Then
                            ' The fill pattern is read through a built-in parameter id and written
                            ' as its name, which is what the import looks up.
                            Dim fpid = CType(walltype, ElementType).Parameter(CType(-1002106, BuiltInParameter)).AsElementId
                            matret(rowIndex, nvals) = getFillPatternNameByID(fpid, mdoc.Document)
                            nvals += 1
                        Else
                            matret(rowIndex, nvals) = GetSetParVal(walltype, k, "NotSet", False, mdoc.Document, False, Nothing, False, -1, False, False, Nothing, False, False)
                            nvals += 1
                        End If
                    Next


                    Dim category As String = "Walls"
                    Dim ds As String = ""
                    ' The Walls category's material supplies the material code for "<By Category>"
                    ' layers.
                    Dim shcat = getCat(category, ds, Nothing, BuiltInCategory.INVALID)




                    Try
                        Dim compStruct = walltype.GetCompoundStructure
                        ' A type without a compound structure, such as a curtain or stacked type,
                        ' keeps its parameter cells but gets no layer cells.
                        If compStruct Is Nothing Then
                            'layers is blanked
                            rowIndex += 1
                            Continue For
                        End If
                        'Step through each relevant layer
                        Dim walllayers As List(Of CompoundStructureLayer) = compStruct.GetLayers
                        Dim FirstCoreLayer = compStruct.GetFirstCoreLayerIndex
                        Dim lastcorelayer = compStruct.GetLastCoreLayerIndex

                        ' All layers are written. For a type with more than eight layers, the
                        ' extra groups have no heading, and the import stops reading at the first
                        ' heading without "layer".
                        For ii = 0 To walllayers.Count - 1
                            Dim layer = walltype.GetCompoundStructure.GetLayers(ii)
                            ' An integer value of -1 is the invalid id, written as the same "<By
                            ' Category>" text the import maps back.
                            If layer.MaterialId.IntegerValue = -1 Then
                                matret(rowIndex, nvals) = "<By Category>"
                                nvals += 1
                            Else
                                matret(rowIndex, nvals) = getMatNamebyID(layer.MaterialId, Nothing)
                                nvals += 1
                            End If
                            matret(rowIndex, nvals) = layer.Function.ToString
                            nvals += 1
                            'Thickness
                            matret(rowIndex, nvals) = unitsNativetoProj(CStr(layer.Width), Nothing, True, True, Nothing)
                            nvals += 1
                            If layer.MaterialId.IntegerValue = -1 Then
                                'get material code from category structure
                                If shcat.Material IsNot Nothing Then
                                    matret(rowIndex, nvals) = getMatParameter(shcat.Material.Name, "Mark", Nothing)
                                    nvals += 1
                                Else
                                    'category hasn't initialised this parameter
                                    matret(rowIndex, nvals) = ""
                                    nvals += 1
                                End If
                            Else
                                matret(rowIndex, nvals) = getMatParameter(getMatNamebyID(walltype.GetCompoundStructure.GetLayers(ii).MaterialId, Nothing), "Mark", Nothing)
                                nvals += 1
                            End If

                            ' The core flag is true for indices from the first to the last core
                            ' layer, stored as the text "True" or "False" and read back by isTrue
                            ' on import.
                            If ii >= FirstCoreLayer And ii <= lastcorelayer Then
                                matret(rowIndex, nvals) = True
                                nvals += 1
                            Else
                                matret(rowIndex, nvals) = False
                                nvals += 1
                            End If
                            matret(rowIndex, nvals) = layer.LayerCapFlag.ToString
                            nvals += 1

                        Next 'Layer

                    Catch ex As Exception
                        ' If reading the layers throws, the row keeps whatever cells were already
                        ' written and the next type is processed.
                        rowIndex += 1
                        Continue For

                    End Try

                    rowIndex += 1

                    System.Windows.Forms.Application.DoEvents()
                    ' Cancelling returns before ExcelWrite, so nothing is written, not even blocks
                    ' that were already finished.
                    If Abort Then
                        prog.Close()
                        Abort = False
                        Return
                    End If

                End If 'kind

            Next  'Walltype
            '

            matret = addheaderrow(matret, headrec)
            allData = combineArrays(allData, matret, True)
            prog.Close()

        Next 'Wall kind


        ' write the output files.
        If ExcelWrite(fName, allData, Nothing, False, False, False, Nothing, True, False, False, Nothing, True, False, delim) Then
            ExcelOpen(fName, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Puts head as a new row 0 above arr. A Nothing head returns arr unchanged, and a Nothing arr
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function addheaderrow(arr(,) As String, head() As String) As String(,)
        If arr Is Nothing And head Is Nothing Then Return Nothing
        If head Is Nothing Then Return arr
        If arr Is Nothing Then Return Nothing

        'Return an array in which the first row has been added to arr

        Dim newi As Integer
        ' The result is as wide as the wider of the two: arr with columns 0..5 and head with
        ' elements 0..7 gives columns 0..7.
        newi = Math.Max(arr.GetUpperBound(1), head.GetUpperBound(0))


        Dim arr3(arr.GetUpperBound(0) + 1, newi) As String
        ' Cells that neither head nor arr fill keep the value initArray sets, so short rows are
        ' padded rather than left as Nothing.
        initArray(arr3, "", False)

        For i = 0 To head.GetUpperBound(0)
            arr3(0, i) = head(i)
        Next
        ' Data rows shift down by one, so row i of arr becomes row i + 1 of the result.
        For i = 0 To arr.GetUpperBound(0)
            For j = 0 To arr.GetUpperBound(1)
                arr3(i + 1, j) = arr(i, j)
            Next
        Next


        Return arr3

    End Function


End Class
