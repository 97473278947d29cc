' Imports and exports the active Revit project's fill patterns through a CSV file with one row per
' pattern. Execute stores the active document, then main shows a dialog in a loop. Each OK copies
' the add, delete and update check boxes and the file path into shared fields, then runs
' exportFillPatterns or importFillPatterns, and both read those fields, so main must set them
' first. Export builds its rows with listfillPatterns under a header whose fourth column is
' Target, and import checks for that same cell before applying each row as an add, delete, rename
' or grid change, or only logging it when the matching check box is off. compareFillGrids decides
' whether an existing pattern's grids already match a row.
Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports Autodesk.Revit.UI.Events


''' <summary>
''' Manual transaction mode means Revit opens no transaction for this command, so any document
''' change must run inside a transaction the code opens itself.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class FillPatternsImport : Implements IExternalCommand
    ''' <summary>
    ''' Set in Execute and read by exportFillPatterns to reach the document.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Shared slist As New SortedList
    Public Shared csvfile As String
    ''' <summary>
    ''' Copied from the dialog on every OK in main; each flag turns its kind of change from a logged
    ''' "would be" entry into a real change.
    ''' </summary>
    Public Shared cbDel, cbAdd, cbUpd As Boolean
    ''' <summary>
    ''' Runs synchronously: main blocks until the dialog is closed with anything but OK, and
    ''' transStop runs once afterwards. Succeeded is returned on every normal path, and message and
    ''' elements are left untouched.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        ' variable initialization
        Dim revitApp As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim activeDocument As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        regularCheckLicense()
        main()
        transStop()
        Return Result.Succeeded
    End Function 'Execute
    Public Shared Sub main()
        Dim csvform As New ImpExpMatWallLineForm("fillpattern")
        csvform.Text = "Import / Export Fill Patterns"
        ' The same form instance is shown again after each action, so its check boxes and file
        ' path keep the user's last entries; any result other than OK ends the loop.
        Do While System.Windows.Forms.DialogResult.OK = csvform.ShowDialog()
            cbAdd = csvform.cbAdd.Checked
            cbDel = csvform.cbDelete.Checked
            cbUpd = csvform.cbUpd.Checked
            csvfile = csvform.tbFile.Text
            ' The button that closed the dialog is found through ActiveControl, by name for export
            ' and by reference for import; any other active control just reopens the dialog.
            If csvform.ActiveControl.Name = "cmdExport" Then
                exportFillPatterns()
            ElseIf csvform.ActiveControl.Equals(csvform.cmdAddUpd) Then
                importFillPatterns()
            End If
        Loop
        Exit Sub
    End Sub
    ''' <summary>
    ''' Import fill pattern definitions into the project. 
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function importFillPatterns() As Integer
        Dim ss As String
        Dim patternArray(,) As String
        ss = csvfile
        ' Row 0 is the header and the columns follow the export header: 0 Name, 1 Delete, 2
        ' Rename, 3 Target, 4 GridCount, 5 IsSolid, 6 HostOrientation, 7 and 8 the first angle and
        ' spacing, 9 and 10 the second.
        patternArray = CType(ExcelRead(ss, 0, 0, False, -1, "", False), String(,))

        Dim X As Integer
        Dim addedgroupcount As Integer = 0
        Dim updgroupcount As Integer = 0
        Dim delgroupcount As Integer = 0
        Dim logstring As String = ""
        ' A file whose header cell differs makes the function fall through and return 0 with no
        ' message. A workset held by someone else shows its owner and also returns 0.
        If patternArray(0, 3).Equals("Target") Then 'check header row
            If Not getWSIsEditable("Fill Patterns", False) = "True" Then
                MsgBox("Fill Patterns workset is not available for editting. Currently owned by " & CStr(getWSIsEditable("Fill Patterns", True)))
            Else
                ' The upper bound equals the number of data rows, e.g. a header plus 10 rows gives
                ' 10 steps.
                Dim pBar1 As ProgressForm = Utils.progressBar(patternArray.GetUpperBound(0), "Importing Fill Patterns")
                transStart("Importing Patterns")
                'each pattern check for delete or update by name. if name not exists add new
                For X = 1 To patternArray.GetUpperBound(0) 'row
                    Dim tempLogString As String = ""
                    Dim status As Boolean = False
                    pBar1.pBar.PerformStep()
                    pBar1.label.Text = patternArray(X, 0)
                    Dim f1 As FillPatternElement
                    ' check rename
                    If Not String.IsNullOrWhiteSpace(patternArray(X, 2)) Then 'there is a rename name specified in 2
                        f1 = getFillPatternElementByName(patternArray(X, 2), MYactiveDoc.doc, True)
                        If f1 Is Nothing Then
                            f1 = getFillPatternElementByName(patternArray(X, 0), MYactiveDoc.doc, True)
                        Else    ' Pattern of rename value found
                            tempLogString &= "-- Fill pattern of RENAME value found" & "{" & patternArray(X, 2) & "{" & patternArray(X, 0) & "}"
                            patternArray(X, 0) = patternArray(X, 2)
                            ' do not rename pattern of the same name. S/B a mistake
                            patternArray(X, 2) = ""
                        End If
                    Else
                        f1 = getFillPatternElementByName(patternArray(X, 0), MYactiveDoc.doc, True)
                    End If
                    ' The delete count rises even when cbDel is off, so it also counts deletions
                    ' that would happen; a row naming no existing pattern is neither counted nor
                    ' logged.
                    If isTrue(patternArray(X, 1)) Then    'Line is to be deleted
                        If Not f1 Is Nothing Then
                            If cbDel Then
                                tempLogString &= "-- Deleted" & "{" & patternArray(X, 0) & "}"
                                MYactiveDoc.doc.Delete(f1.Id)
                                delgroupcount += 1
                            Else
                                tempLogString &= "-- Would be Deleted" & "{" & patternArray(X, 0) & "}"
                                delgroupcount += 1
                            End If
                        End If
                    Else    'if not delete line then check for Renames
                        Dim rename As String = patternArray(X, 2)
                        If Not String.IsNullOrWhiteSpace(rename) Then 'there is a rename name specified in 2
                            If cbUpd Then
                                ' A rejected rename is caught and logged, so the row goes on to
                                ' the grid checks and the import continues.
                                Try
                                    f1.Name = rename
                                    tempLogString &= "-- Renamed" & "{" & patternArray(X, 0) & "{" & rename & "}"
                                Catch ex As Exception
                                    tempLogString &= "-- Rename FAILED" & "{" & patternArray(X, 0) & "{" & rename & "}"
                                End Try
                            Else
                                tempLogString &= "-- Would be Renamed" & "{" & patternArray(X, 0) & "{" & rename & "}"
                            End If
                        End If
                        ' Export writes "Custom Hatch" into column 7 when grids are not
                        ' perpendicular or exceed two, which shifts the angle pairs one column
                        ' right, so such rows get only a log entry and are neither created nor
                        ' compared.
                        If patternArray(X, 7).Contains("Custom") Then    ' grid[0] angle
                            tempLogString &= "-- Custom Hatch" & "{" & patternArray(X, 0) & "{Unable to check Pattern}"

                        Else

                            ' cannot add pattern if no angle spacing is supplied 
                            Dim tempangle As Double = 0
                            Dim tempoffset As Double = 0
                            Dim offset As Double = 0
                            ' Degrees are converted to radians, e.g. 45 becomes about 0.785. A
                            ' blank column 7 leaves the first angle and spacing at 0.
                            If Not patternArray(X, 7) = "" Then
                                tempangle = deg2rad(CDbl(patternArray(X, 7)))
                                tempoffset = CDbl(unitsProjToNative(patternArray(X, 8)))
                            End If
                            If Not patternArray(X, 9) = "" Then
                                Dim angle = deg2rad(CDbl(patternArray(X, 9)))
                                offset = CDbl(unitsProjToNative(patternArray(X, 10)))
                            End If

                            Dim target As FillPatternTarget

                            ' Any target text other than Model, including a blank cell, is treated
                            ' as Drafting.
                            Select Case patternArray(X, 3)
                                Case "Model" : target = FillPatternTarget.Model
                                Case "Drafting" : target = FillPatternTarget.Drafting
                                Case Else : target = FillPatternTarget.Drafting
                            End Select
                            Dim hostorient As FillPatternHostOrientation = Nothing
                            ' Text that matches none of the three cases leaves hostorient at the
                            ' enum's default value.
                            Select Case patternArray(X, 6)
                                Case "ToView" : hostorient = FillPatternHostOrientation.ToView
                                Case "AsText" : hostorient = FillPatternHostOrientation.AsText
                                Case "ToHost" : hostorient = FillPatternHostOrientation.ToHost
                            End Select

                            ' Patterns are created only when cbAdd is set; otherwise a missing
                            ' pattern is neither counted nor logged.
                            If f1 Is Nothing Then        ' add new pattern if needed OR update existing
                                ' add new pattern specified name does not exists
                                If cbAdd Then                    ' only add or modify if the add flag is true
                                    addedgroupcount += 1
                                    Dim newfill As FillPattern
                                    ' Column 9 only selects the two-spacing constructor: its angle
                                    ' is not passed, and both spacings are applied around
                                    ' tempangle.
                                    If Not patternArray(X, 9) = "" Then
                                        newfill = New FillPattern(patternArray(X, 0), target, hostorient, tempangle, tempoffset, offset)
                                    ElseIf Not patternArray(X, 7) = "" Then
                                        newfill = New FillPattern(patternArray(X, 0), target, hostorient, tempangle, tempoffset)
                                    Else
                                        newfill = New FillPattern(patternArray(X, 0), target, hostorient)
                                    End If
                                    f1 = FillPatternElement.Create(MYactiveDoc.doc, newfill)
                                    tempLogString &= "-- Added" & "{" & f1.Name & "}"
                                End If
                            Else    ' check for modification if the template exists
                                'determine if the target is the same. if not skip
                                Dim fullfill As FillPattern
                                fullfill = f1.GetFillPattern()
                                ' A target or orientation difference sets status and, with cbUpd,
                                ' is written back at once through SetFillPattern before the grid
                                ' check.
                                If Not fullfill.Target.Equals(target) Then
                                    status = True
                                    If cbUpd Then
                                        fullfill.Target = target
                                        f1.SetFillPattern(fullfill)
                                        tempLogString &= "-- Target Changed" & "{" & target.ToString & "}"
                                    Else
                                        tempLogString &= "-- Target Differs" & "{" & target.ToString & "}"
                                    End If
                                End If
                                If Not fullfill.HostOrientation.Equals(hostorient) Then
                                    status = True
                                    If cbUpd Then
                                        fullfill.HostOrientation = hostorient
                                        f1.SetFillPattern(fullfill)
                                        tempLogString &= "-- Host Orientation Changed" & "{" & hostorient.ToString & "}"
                                    Else
                                        tempLogString &= "-- Host Orientation Differs" & "{" & hostorient.ToString & "}"
                                    End If

                                End If
                                ' ----------------------------------------------------------------------------------------------------------------------------
                                ' for existing patterns only update the name or the specified group angle and spacing, required due to fixed structure
                                ' of the fill pattern
                                ' ----------------------------------------------------------------------------------------------------------------------------
                                fullfill.Name = f1.Name
                                ' The expected grids are the column 7 and 8 grid, left out when
                                ' the existing pattern is solid, plus a grid perpendicular to it
                                ' using the column 10 spacing; e.g. 30 degrees gives a second grid
                                ' at 120 degrees.
                                Dim fgl As New List(Of FillGrid)
                                Dim g1 As FillGrid
                                g1 = New FillGrid(tempangle, tempoffset)
                                ' is this rfa content from the autodesk content library v18.1 everytime solid fill has a group.offset al fno value given, whether or not Solid.
                                ' only applies if the pattern is not solid fill
                                If Not fullfill.IsSolidFill Then
                                    fgl.Add(g1)
                                End If
                                ' add fillgrid lines if they exist. a maximum of 2 
                                If Not patternArray(X, 10) = "" Then
                                    g1 = New FillGrid(tempangle + Math.PI / 2, offset)
                                    fgl.Add(g1)
                                End If
                                ' Status is True when the target or host orientation differed. In
                                ' that case the grid update and its count are skipped for this row.
                                If Not compareFillGrids(fullfill.GetFillGrids, fgl) And (Not status) Then
                                    ' Differing patterns are counted even when cbUpd is off, so
                                    ' the count also covers updates that would happen.
                                    updgroupcount += 1
                                    ' can only add an angle that is <> 90 deg to the existing angle + PI / 2.
                                    If cbUpd Then
                                        fullfill.SetFillGrids(fgl)
                                        fullfill.Name = f1.Name
                                        f1.SetFillPattern(fullfill)
                                        tempLogString &= "-- Updated Pattern" & "{" & f1.Name & "}"
                                    Else
                                        tempLogString &= "-- Pattern Differs" & "{" & f1.Name & "}"
                                    End If

                                End If
                            End If
                        End If
                    End If
                    ' Keeps the progress form responsive. If Abort has become True, the import
                    ' stops at once: the flag is reset and Regenerate, transStop and the log are
                    ' skipped, and the function returns 0.
                    System.Windows.Forms.Application.DoEvents()
                    If Abort Then
                        pBar1.Close()
                        Abort = False
                        Exit Function
                    End If
                    ' Entries use "{" between fields and "}" to end a line, the delimiters passed
                    ' to advancedErrorlogbox; e.g. "Fill Pattern A}-- Deleted{A}".
                    If Not String.IsNullOrWhiteSpace(tempLogString) Then
                        logstring &= "Fill Pattern " & patternArray(X, 0) & "}" & tempLogString
                    End If

                Next 'X
                pBar1.Close()
                MYactiveDoc.doc.Regenerate()
                transStop()
                ' The count summary appears only when at least one of the three flags is set;
                ' otherwise just the row total heads the log.
                If delgroupcount + addedgroupcount + updgroupcount > 0 Or Not String.IsNullOrWhiteSpace(logstring) Then
                    If cbUpd Or cbDel Or cbAdd Then
                        logstring = "Total Patterns" & "{" & CStr(patternArray.GetUpperBound(0)) & "}" &
                                "Creation Count" & "{" & CStr(addedgroupcount) & "}" &
                                "Deletion Count" & "{" & CStr(delgroupcount) & "}" &
                                "Updated Count" & "{" & CStr(updgroupcount) & "}" & "}" &
                                logstring
                    Else
                        logstring = "Total Patterns" & "{" & CStr(patternArray.GetUpperBound(0)) & "}" &
                            logstring
                    End If
                Else
                    logstring = "Nothing to do"
                End If
                advancedErrorlogbox(logstring, "Fill Pattern Log", "OK", "{", "}",, False, "IMPORT EXPORT FILL PATTERNS")
                ' Only the number of differing grids is returned; adds and deletes are not
                ' included.
                Return updgroupcount
            End If
        End If

    End Function
    ''' <summary>
    ''' returns true if Fillgrid lists are the same
    ''' </summary>
    ''' <param name="l1"></param>
    ''' <param name="l2"></param>
    ''' <returns></returns>
    Public Shared Function compareFillGrids(l1 As List(Of FillGrid), l2 As List(Of FillGrid)) As Boolean
        ' Either list being Nothing gives False, so two Nothing lists also compare unequal.
        If l1 Is Nothing Or l2 Is Nothing Then Return False
        If l1.Count <> l2.Count Then Return False
        ' Grids are compared by position, so the same grids in reversed order are unequal. Values
        ' within 0.00001 count as equal, e.g. 0.785398 and 0.785401.
        For icount = 0 To l1.Count - 1
            Dim pt1 As FillGrid
            Dim pt2 As FillGrid
            pt1 = l1.ElementAt(icount)
            pt2 = l2.ElementAt(icount)
            If System.Math.Abs(pt1.Angle - pt2.Angle) > 0.00001 Then Return False
            If System.Math.Abs(pt1.Offset - pt2.Offset) > 0.00001 Then Return False
        Next
        Return True
    End Function

    Public Shared Function listfillPatterns(doc As Document, Optional Detailed As Boolean = False, Optional ByRef refMatched As String = Nothing, Optional ByRef colorMatch As SortedList(Of String, Integer) = Nothing) As String(,)
        ' Collects every FillPatternElement in the document and returns one row each, plus groups
        ' of identical definitions through the ByRef arguments.
        Dim filter = New ElementClassFilter(GetType(FillPatternElement))
        Dim collector = New FilteredElementCollector(doc)
        collector.WherePasses(filter)
        Dim collection As ICollection(Of Element) = collector.ToElements()
        Dim pbar1 As ProgressForm = Utils.progressBar(collection.Count, "Processing Fill Patterns")


        ' The key joins target and name, so one name used for both targets is kept twice, while an
        ' exact repeat is reported and skipped.
        Dim fillpatternlist As New SortedList(Of String, FillPatternElement)
        For Each fp As FillPatternElement In collection
            If Not fillpatternlist.ContainsKey(fp.GetFillPattern.Target & fp.Name) Then
                fillpatternlist.Add(fp.GetFillPattern.Target & fp.Name, fp)
            Else
                MsgBox("Ignoring duplicate Fill Pattern: " & myWrap(fp.Name) & " : " & fp.GetFillPattern.Target)
                Continue For
            End If
            Dim c1 As Integer = fp.GetFillPattern.GetFillGrids.Count
        Next
        ' Rows are sized by the full element count, so rows for skipped or deleted patterns stay
        ' empty at the end. With the custom flag and four grids the last value lands in column 15.
        Dim fillpatternarray(collection.Count - 1, 15) As String ' enough space for names, counts and 4 pairs of angles and offsets
        Dim matcharry As New SortedList(Of String, List(Of String))
        Dim iChain As Integer = 0
        For Each fp1 As FillPatternElement In fillpatternlist.Values
            pbar1.pBar.PerformStep()
            ' Patterns whose name contains "import" in any case, or a double quote, are deleted
            ' from the document instead of listed, so this call changes the document.
            If InStr(fp1.Name.ToLower, "import") > 0 Or InStr(fp1.Name.ToLower, """") > 0 Then
                doc.Delete(fp1.Id)
            Else
                Dim i As Integer = 0
                ' Columns 1 and 2 stay blank for the Delete and Rename columns the importer reads
                ' back.
                fillpatternarray(iChain, i) = fp1.Name
                i = i + 3
                pbar1.label.Text = fp1.Name
                If Detailed Then
                    Dim fillp1 As FillPattern = fp1.GetFillPattern
                    fillpatternarray(iChain, i) = fillp1.Target.ToString
                    i = i + 1
                    fillpatternarray(iChain, i) = fillp1.GridCount.ToString
                    i = i + 1
                    fillpatternarray(iChain, i) = fillp1.IsSolidFill.ToString
                    i = i + 1
                    fillpatternarray(iChain, i) = fillp1.HostOrientation.ToString
                    i = i + 1
                    ' ------------- The list should come out in order in theory -----------------------
                    ' first scan for the matching element
                    Dim fillgridlist As ICollection(Of FillGrid) = fillp1.GetFillGrids
                    Dim igridcount As Integer = 0
                    If fillgridlist.Count = 2 Then
                        Dim ang1 As FillGrid = fillgridlist.ElementAt(0)
                        Dim ang2 As FillGrid = fillgridlist.ElementAt(1)
                        ' A pair is flagged as custom when the grids are more than 0.1 rad away
                        ' from perpendicular. For example, 0 and 45 deg gives |0.785 - 1.571| =
                        ' 0.785, which is custom. 0 and 90 deg gives 0, which is not. 0 and 135
                        ' deg gives 0.785, which is also custom.
                        Dim angsub As Double = Math.Abs(Math.Abs(ang1.Angle - ang2.Angle) - Math.PI / 2)
                        If angsub > 0.1 Then
                            fillpatternarray(iChain, i) = "Custom Hatch"
                            i = i + 1
                        End If
                    ElseIf fillgridlist.Count > 2 Then
                        fillpatternarray(iChain, i) = "Custom Hatch"
                        i = i + 1
                    End If
                    ' At most four grids are written, in eight columns, because the loop exits
                    ' after the fourth.
                    For Each fillgridline As FillGrid In fillgridlist
                        fillpatternarray(iChain, i) = rad2deg(fillgridline.Angle).ToString
                        i = i + 1
                        fillpatternarray(iChain, i) = unitsNativetoProj(fillgridline.Offset).ToString
                        i = i + 1
                        igridcount += 1
                        If igridcount > 3 Then Exit For
                    Next
                End If
                ' print the element angle spacing
                ' assume max 2 angle spacings
                Dim s1 As String = fillpatternarray.myrowtostring(iChain, 4, , "{")
                If matcharry.ContainsKey(s1) Then
                    Dim masteraddress As List(Of String) = matcharry(s1)
                    masteraddress.Add(fp1.Name)
                    matcharry(s1) = masteraddress
                Else
                    Dim masteraddress As New List(Of String)
                    masteraddress.Add(fp1.Name)
                    matcharry.Add(s1, masteraddress)
                End If
                iChain = iChain + 1
                System.Windows.Forms.Application.DoEvents()
                ' On abort the flag is reset and Nothing is returned, leaving refMatched and
                ' colorMatch unchanged.
                If Abort Then
                    pbar1.Close()
                    Abort = False
                    Exit Function
                End If
            End If
        Next
        pbar1.Close()
        refMatched = ""
        If colorMatch Is Nothing Then colorMatch = New SortedList(Of String, Integer) 'create a new sortedlist because one is not supplied
        Dim iRef As Integer = 3 'start at 3 because the lines group is 1 and the value is always bold = 2 bold lines
        ' Only keys holding two or more names form a match group. Every name in a group gets the
        ' same index and the next group the next one, e.g. two groups give indices 3 and 4.
        For iMatch = 0 To matcharry.Count - 1
            Dim kv2 As List(Of String) = matcharry.ElementAt(iMatch).Value
            If kv2.Count > 1 Then
                Dim matchstring As String = ""
                For icount = 0 To kv2.Count - 1
                    matchstring = matchstring & kv2.ElementAt(icount) & "{"
                    colorMatch.Add(kv2.ElementAt(icount), iRef)
                Next
                matchstring = matchstring.trimEnd("{")
                refMatched = refMatched & "Matching FillPatterns" & "{" & matchstring & "}"
                iRef += 1
            End If
        Next
        Return fillpatternarray
    End Function
    Public Shared Sub exportFillPatterns()
        Dim activeDocument As Document = mdoc.Document
        ' Stops without exporting if fileOverwrite returns False.
        If Not fileOverwrite(csvfile) Then Exit Sub
        Dim headerstring As String
        Dim header() As String
        Dim i As Integer
        ' Gives seven fixed columns plus Angle1/Spacing1 to Angle4/Spacing4, 15 in all; its Target
        ' column is the cell the importer checks.
        headerstring = "Name,Delete,Rename,Target,GridCount,IsSolid,HostOrientation"
        For i = 1 To 4
            headerstring &= ",Angle" & i.ToString & ",Spacing" & i.ToString
        Next
        header = stringToSingleArray(headerstring, ",")
        Dim refMatched As String = ""
        Dim matchRef As New SortedList(Of String, Integer)
        ' matchRef carries each matched name's group index from listfillPatterns into ExcelWrite.
        Dim fparray As String(,) = listfillPatterns(MYactiveDoc.doc, True, refMatched, matchRef)
        ExcelWrite(csvfile, fparray, header, True, False, False, Nothing, True, False, True, matchRef)
        ExcelOpen(wrap(csvfile))
    End Sub
    Public Sub New()

    End Sub
End Class
