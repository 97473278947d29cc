' Moves a document's line patterns between Revit and a spreadsheet file in both directions.
' Execute records the active UI document and runs main, which shows a dialog until it is closed;
' each confirmed pass copies the checkbox options and file path into shared fields and then runs
' either an export or an import. Export builds a string table from the uniquely named line pattern
' elements: name, empty Delete and Rename columns, then Length/Type pairs. Import reads such a
' table back, row by row inside a transaction, and deletes, renames, updates or creates patterns
' as the Delete, Update and Add options allow, ending with a log box.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' Manual transaction mode means Revit opens no transaction for this command, so every model change
''' here must run inside a transaction the command starts itself.
''' </summary>
<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class LinesImport
    Implements IExternalCommand
    ''' <summary>
    ''' Shared so that Exportlines, which takes no arguments, can reach the document; Execute must
    ''' set it before main runs.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' The file path and the three option flags are filled by main from the dialog on each pass,
    ''' before the export or import runs.
    ''' </summary>
    Public Shared csvfile As String
    Public Shared cbDel As Boolean
    Public Shared cbAdd As Boolean
    Public Shared cbUpd As Boolean
    Public Shared slist As New SortedList
    ''' <summary>
    ''' The order matters: mdoc and myDocInit are set up before main, because both the export and
    ''' the import read document state that these calls establish.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        Dim papp As Application = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        main()
        transStop(True, False)
        Return Result.Succeeded
    End Function
    ''' <summary>
    ''' The loop runs again each time the dialog returns OK, so the user can export and import
    ''' repeatedly in one command. The flags are re-read every pass. Export is chosen by the active
    ''' control's name and import by comparing it with cmdAddUpd; any other control only shows the
    ''' dialog again.
    ''' </summary>
    Public Shared Sub main()
        Dim m As New ImpExpMatWallLineForm("line")
        m.Text = "Import / Export Line Patterns"
        While m.ShowDialog() = DialogResult.OK
            cbAdd = m.cbAdd.Checked
            cbDel = m.cbDelete.Checked
            cbUpd = m.cbUpd.Checked
            csvfile = m.tbFile.Text
            If m.ActiveControl.Name = "cmdExport" Then
                Exportlines()
            ElseIf m.ActiveControl.Equals(m.cmdAddUpd) Then
                transStart("Processing Line Styles", False)
                importLinePatterns()
                transStop(False, False)
            End If
        End While
        Return
    End Sub

    ''' <summary>
    ''' Expects row 0 to be the header written by Exportlines, with column 0 name, 1 delete flag, 2
    ''' new name, and Length/Type pairs from column 3. Returns the number of patterns whose segments
    ''' were written back.
    ''' </summary>
    Public Shared Function importLinePatterns() As Integer
        Dim ex As String = csvfile

        Dim iSheet As Long = 0
        Dim lRow As Long = 0
        Dim header As Boolean = False
        Dim lastcol As Integer = -1
        Dim Usedrange As String = ""
        Dim userCancel As Boolean = False
        Dim items As String(,) = ExcelRead(ex, iSheet, lRow, header, lastcol, Usedrange, userCancel)
        Dim i1 As Integer = 0
        Dim changeCount As Integer = 0
        ' Column 3 of the header must read Length1; if columns were added or removed, the pairs
        ' would be read from the wrong place, so the import stops before changing anything.
        If Not items(i1, 3).Equals("Length1") Then
            Dim result As MsgBoxResult = MsgBox("Excel Line Pattern import file format is incorrect. Please do not add or remove columns from the export file.")
            Return changeCount
        End If
        ' The workset is checked before any edit, so a workset owned by someone else stops the
        ' import with no partial changes.
        If getWSIsEditable("Line Patterns") <> "True" Then
            MsgBox("Line Patterns workset is not available for editting. Currently owned by " & getWSIsEditable("Line Patterns", True))
            Return Nothing
        End If


        Dim wset0 As New ElementSet
        Dim myprogressbar As ProgressForm = Utils.progressBar(items.GetUpperBound(0), "Import line patterns", True)

        Dim tlinePatternSource As Autodesk.Revit.DB.LinePatternElement
        Dim tlinePatternTarget As Autodesk.Revit.DB.LinePattern

        Dim tstr As String = ""
        Dim deleteCount As Integer = 0
        Dim newCount As Integer = 0
        Dim unchangedCount As Integer = 0
        Dim isnewpattern As Boolean = False

        For q = 1 To items.GetUpperBound(0)
            Dim SingleResult As String = ""

            myprogressbar.pBar.PerformStep()
            ' A blank name ends the import at once and returns the number of rows before it,
            ' without the regenerate or the log at the end.
            If String.IsNullOrWhiteSpace(items(q, 0)) Then
                myprogressbar.Close()
                Return q - 1
            End If
            myprogressbar.label.Text = items(q, 0)

            tlinePatternSource = Nothing
            ' If a pattern already bears the requested new name, that pattern becomes the row's
            ' target and the rename is dropped. For example, row A renamed B, with B present, is
            ' handled as B and logs a failed rename. Otherwise the row is looked up by its current
            ' name.
            If Not String.IsNullOrWhiteSpace(items(q, 2)) Then 'has new name
                tlinePatternSource = getLinePatternElementByExactName(items(q, 2), MYactiveDoc.doc, Nothing)
                If tlinePatternSource Is Nothing Then
                    tlinePatternSource = getLinePatternElementByExactName(items(q, 0), MYactiveDoc.doc, Nothing)
                Else
                    SingleResult = SingleResult & "FAILED -- Line pattern rename, value EXISTS" & "{" & items(q, 2) & "{" & items(q, 0) & "}"
                    items(q, 0) = items(q, 2)
                    items(q, 2) = ""
                End If

            Else
                tlinePatternSource = getLinePatternElementByExactName(items(q, 0), MYactiveDoc.doc, Nothing)
            End If

            Dim tDelete As Boolean = isTrue(items(q, 1))

            ' A row with no matching element is skipped when it is marked for deletion or when Add
            ' is off; otherwise a pattern is built in memory and only becomes an element at
            ' creation further down.
            If tlinePatternSource Is Nothing Then
                If tDelete Then
                    'It is a delete
                    Continue For
                Else

                    If Not cbAdd Then Continue For

                    ' This pattern exists only in memory. An element is created from it further
                    ' down.
                    tlinePatternTarget = New LinePattern(items(q, 0))

                    isnewpattern = True
                End If
            Else
                isnewpattern = False
                tlinePatternTarget = tlinePatternSource.GetLinePattern
            End If
            ' Deletions are counted even when Delete is off, so the summary also reports rows that
            ' would be deleted.
            If tDelete And Not tlinePatternSource Is Nothing Then
                If cbDel Then
                    MYactiveDoc.doc.Delete(tlinePatternSource.Id)
                    SingleResult = SingleResult & "-- Deleting" & "{" & items(q, 0) & "}"
                Else
                    SingleResult = SingleResult & "-- Would be Deleted" & "{" & items(q, 0) & "}"
                End If

                deleteCount = deleteCount + 1
            Else

                ' For a pattern that does not exist yet, the rename value simply becomes the name
                ' to create: row A renamed C, with neither present, creates C.
                If Not String.IsNullOrWhiteSpace(items(q, 2)) AndAlso tlinePatternSource Is Nothing Then
                    items(q, 0) = items(q, 2)
                    items(q, 2) = ""
                ElseIf Not String.IsNullOrWhiteSpace(items(q, 2)) Then
                    Try
                        ' Without Update the rename is only reported. When it is applied, column 0
                        ' takes the new name, so the later messages and the creation step refer to
                        ' it.
                        If Not cbUpd Then
                            If tlinePatternSource.Name <> items(q, 2) Then
                                SingleResult = SingleResult & "-- Would be Renamed" & "{" & items(q, 2) & "}"
                            End If
                        Else

                            If tlinePatternSource.Name <> items(q, 2) Then
                                tlinePatternSource.Name = items(q, 2)
                                SingleResult = SingleResult & "-- Renamed" & "{" & items(q, 0) & "{" & items(q, 2) & "}"
                                items(q, 0) = items(q, 2) 'Change Index Values if renamed?
                                items(q, 2) = ""
                            End If

                        End If
                    Catch ex1 As Exception
                        SingleResult = SingleResult & "-- Rename FAILED" & "{" & items(q, 2) & "}"
                    End Try
                End If

                Dim tSegments As New List(Of Autodesk.Revit.DB.LinePatternSegment)()

                ' Pairs are read from column 3 in steps of two and stop at the first empty length.
                ' The bound is one short of the last column, so index2 + 1 stays in range. For
                ' example, 0.5, Dash, 0.25, Space gives two segments. A Dot gets length 0, and an
                ' unknown type becomes Invalid.
                For index2 = 3 To items.GetUpperBound(1) - 1 Step 2
                    If items(q, index2) = "" Then
                        Exit For
                    End If
                    Dim tseg As New LinePatternSegment
                    tseg.Length = unitsProjtoNative(items(q, index2))
                    Dim ttyp As String = items(q, index2 + 1)
                    Select Case ttyp
                        Case "Space"
                            tseg.Type = LinePatternSegmentType.Space
                        Case "Dot"
                            tseg.Type = LinePatternSegmentType.Dot
                            tseg.Length = 0
                        Case "Dash"
                            tseg.Type = LinePatternSegmentType.Dash
                        Case Else
                            tseg.Type = LinePatternSegmentType.Invalid
                    End Select
                    tSegments.Add(tseg)
                Next
                Dim existingSegments = tlinePatternTarget.GetSegments
                ' If the file segments match the stored ones, an existing pattern with no message
                ' is counted as unchanged and left out of the log. A match that already carries a
                ' message, such as a rename, falls through to be logged.
                Dim bb As Boolean = compareLineSegmentLists(tlinePatternTarget.GetSegments, tSegments)
                If bb And Not isnewpattern Then
                    If String.IsNullOrWhiteSpace(SingleResult) Then 'nothing has changed
                        unchangedCount = unchangedCount + 1
                        Continue For
                    End If
                Else
                    ' Segments are set on the in-memory copy first. The copy takes the element's
                    ' current name, possibly just renamed, before SetLinePattern stores it, and
                    ' that write-back happens only when Update is on.
                    tlinePatternTarget.SetSegments(tSegments)
                    If isnewpattern = False Then
                        If cbUpd Then
                            Try
                                tlinePatternTarget.Name = tlinePatternSource.Name
                                tlinePatternSource.SetLinePattern(tlinePatternTarget)
                                SingleResult = SingleResult & "-- Line pattern changed" & "{" & tlinePatternSource.Name & "}"
                                changeCount = changeCount + 1 'this should count those changed
                            Catch
                                SingleResult = SingleResult & "-- Line pattern change failed for" & "{" & items(q, 0) & "}"
                            End Try
                        Else
                            SingleResult = SingleResult & "-- Line pattern differs" & "{" & items(q, 0) & "}"
                        End If
                    Else
                        ' Creation uses column 0, which may already hold the rename value, and a
                        ' failure is logged rather than stopping the loop.
                        If tlinePatternSource Is Nothing Then
                            Try
                                tlinePatternTarget.Name = items(q, 0)
                                tlinePatternSource = Autodesk.Revit.DB.LinePatternElement.Create(MYactiveDoc.doc, tlinePatternTarget)
                                SingleResult = SingleResult & "-- Line pattern Creation succeeded for" & "{" & tlinePatternTarget.Name & "}"
                                newCount = newCount + 1
                            Catch
                                SingleResult = SingleResult & "-- Line pattern creation failed for" & "{" & items(q, 0) & "}"
                            End Try
                        End If
                    End If
                End If
            End If
            ' Pending window messages are processed so that the progress form can repaint and
            ' respond before the Abort check. An abort returns 0 and skips the regenerate and the
            ' log.
            System.Windows.Forms.Application.DoEvents()

            If Abort Then
                myprogressbar.Close()
                Abort = False
                Return 0
            End If
            If Not String.IsNullOrWhiteSpace(SingleResult) Then
                ' The braces act as separators; they are passed as the split markers to
                ' advancedErrorlogbox below.
                tstr = tstr & "Line Pattern " & items(q, 0) & "}" & SingleResult
            End If
        Next
        myprogressbar.Close()
        MYactiveDoc.doc.Regenerate()
        ' Total Patterns is the table's upper row bound, which equals the data row count because
        ' row 0 is the header. The counts are added only when some option is on, and Nothing to do
        ' appears only when nothing changed and no row produced a message.
        If deleteCount + newCount + changeCount > 0 Or Not String.IsNullOrWhiteSpace(tstr) Then
            If cbUpd Or cbDel Or cbAdd Then
                tstr = "Total Patterns" & "{" & CStr(items.GetUpperBound(0)) & "}" & "Creation Count" & "{" & CStr(newCount) & "}" & "Deletion Count{" & CStr(deleteCount) & "}" & "Updated Count{" & CStr(changeCount) & "}" & "}" & tstr
            Else
                tstr = "Total Patterns" & "{" & CStr(items.GetUpperBound(0)) & "}" & tstr
            End If
        Else
            tstr = "Nothing to do"
        End If
        advancedErrorlogbox(tstr, "Line Pattern Log", "OK", "{", "}")
        Return changeCount
    End Function

    ''' <summary>
    ''' Lists match only when both exist, have the same count, and agree segment by segment in
    ''' order. Lengths may differ by up to 0.00001, so 0.5 and 0.500004 match; types are compared by
    ''' their enum names.
    ''' </summary>
    Public Shared Function compareLineSegmentLists(l1 As List(Of Autodesk.Revit.DB.LinePatternSegment), l2 As List(Of Autodesk.Revit.DB.LinePatternSegment)) As Boolean
        Dim rvalue As Boolean = True
        If l1 Is Nothing Or (l2 Is Nothing) Then Return False
        If l1.Count <> l2.Count Then Return False
        For index = 0 To l1.Count - 1
            Dim s1 As Autodesk.Revit.DB.LinePatternSegment = l1.ElementAt(index)
            Dim s2 As Autodesk.Revit.DB.LinePatternSegment = l2.ElementAt(index)
            If Math.Abs(s1.Length - s2.Length) > 0.00001 Then
                Return False
            End If
            If s1.Type.ToString <> s2.Type.ToString Then
                Return False
            End If
        Next
        Return rvalue
    End Function


    ''' <summary>
    ''' The header has one Length/Type pair per segment column pair in the table. With at most three
    ''' segments the upper column bound is 8, and (8 - 1) \ 2 = 3 gives Length1 to Type3: nine
    ''' headers for columns 0 to 8. tmatch carries the groups of duplicate patterns to ExcelWrite.
    ''' </summary>
    Public Shared Sub Exportlines()
        Dim ex As String = csvfile

        Dim adoc As Autodesk.Revit.DB.Document = mdoc.Document
        If Not fileOverwrite(ex) Then Exit Sub
        Dim tmatch As New SortedList(Of String, Integer)
        Dim tstr2 As String = Nothing
        Dim items As String(,) = listLinePatterns(mdoc.Document, True, tstr2, tmatch)
        If items Is Nothing Then Exit Sub
        Dim tstring1 As String = "Name,Delete,Rename"
        Dim i As Integer
        For i = 1 To (items.GetUpperBound(1) - 1) \ 2
            tstring1 = tstring1 & ",Length" & i.ToString & ",Type" & i.ToString
        Next
        Dim headerString As String() = stringToSingleArray(tstring1, ",")
        ExcelWrite(ex, items, headerString, True, False, False, Nothing, True, False, True, tmatch)
        ExcelOpen(ex)
    End Sub

    ''' <summary>
    ''' Returns one row per uniquely named pattern, in name order, plus an optional text of matching
    ''' groups and a name-to-number map for those groups.
    ''' </summary>
    Public Shared Function listLinePatterns(doc As Autodesk.Revit.DB.Document, Optional Detailed As Boolean = False, Optional ByRef refMatched As String = Nothing, Optional ByRef colorMatch As SortedList(Of String, Integer) = Nothing) _
        As String(,)
        Dim pfilter As Autodesk.Revit.DB.ElementClassFilter = New Autodesk.Revit.DB.ElementClassFilter(GetType(Autodesk.Revit.DB.LinePatternElement))

        Dim collector2 As Autodesk.Revit.DB.FilteredElementCollector = New Autodesk.Revit.DB.FilteredElementCollector(doc)
        collector2.WhereElementIsNotElementType()
        collector2.WherePasses(pfilter)
        Dim myElements As ICollection(Of Element) = collector2.ToElements
        Dim myProgressBar As ProgressForm = Utils.progressBar(myElements.Count, "Processing Line Patterns", True)


        Dim tcounter As Integer = 0
        'create filtered List
        Dim slist As SortedList(Of String, LinePatternElement) = New SortedList(Of String, LinePatternElement) 'from filteredelementcollector
        Dim maxpatSegCount As Integer = 0
        For Each fp As LinePatternElement In myElements
            ' Names are the sort keys, so a second pattern with the same name is reported and left
            ' out of both the table and the segment maximum.
            If Not slist.ContainsKey(fp.Name) Then
                slist.Add(fp.Name, fp)
            Else
                MsgBox("Ignoring duplicate Line Pattern named: " & fp.Name.myWrap)
                Continue For
            End If
            Dim patSegCount = fp.GetLinePattern.GetSegments.Count
            If patSegCount > maxpatSegCount Then
                maxpatSegCount = patSegCount
            End If
        Next
        ' Rows are sized by all collected elements, duplicates included, so rows past the unique
        ' names stay empty. The upper column bound of maxpatSegCount * 2 + 2 covers name, Delete
        ' and Rename, plus one pair per segment.
        Dim ptable As String(,) = New String(myElements.Count - 1, (maxpatSegCount * 2 + 2)) {}
        Dim dupSegmentlist As New SortedList(Of String, List(Of String))
        For Each fp As LinePatternElement In slist.Values
            myProgressBar.pBar.PerformStep()
            myProgressBar.label.Text = fp.Name
            Dim coln As Integer = 0
            Dim pattern As LinePattern = fp.GetLinePattern

            ptable(tcounter, coln) = pattern.Name.ToString
            ' Columns 1 and 2 stay empty so the user can fill Delete and Rename in the exported
            ' file.
            coln = coln + 3
            Dim Segments As Generic.ICollection(Of Autodesk.Revit.DB.LinePatternSegment)
            If Detailed = True Then
                Segments = pattern.GetSegments
                For Each seg As LinePatternSegment In Segments
                    ptable(tcounter, coln) = unitsNativetoProj(CType(seg.Length, String)).ToString
                    coln = coln + 1
                    ptable(tcounter, coln) = seg.Type.ToString
                    coln = coln + 1
                    ' The table grows by one pair when a row reaches the last column. Only the
                    ' last dimension can be changed with Preserve, which is why the columns are
                    ' the dimension that grows.
                    If coln > ptable.GetUpperBound(1) Then
                        ReDim Preserve ptable(ptable.GetUpperBound(0), ptable.GetUpperBound(1) + 2)
                    End If
                Next
            End If
            ' Patterns whose row text from myRowtoString is identical share one key, which
            ' collects their names into a group.
            Dim skey As String = ptable.myRowtoString(tcounter, 2)
            If dupSegmentlist.ContainsKey(skey) Then
                Dim l As List(Of String) = dupSegmentlist.Item(skey)
                l.Add(fp.Name)
                dupSegmentlist(skey) = l
            Else
                Dim l As New List(Of String)
                l.Add(fp.Name)
                dupSegmentlist.Add(skey, l)
            End If

            tcounter = tcounter + 1

            System.Windows.Forms.Application.DoEvents()
            If Abort Then
                myProgressBar.Close()
                Abort = False
                Return Nothing
            End If
        Next
        myProgressBar.Close()
        ' A map is created when the caller passed none, so the additions below always have a
        ' target.
        If colorMatch Is Nothing Then colorMatch = New SortedList(Of String, Integer)
        ' Each group of two or more names receives its own number, starting at 3 and rising by one
        ' per group; single names get no entry.
        Dim tcor As Integer = 3
        For index = 0 To dupSegmentlist.Count - 1
            Dim l1 As List(Of String) = dupSegmentlist.ElementAt(index).Value
            If l1.Count <= 1 Then Continue For
            Dim tstr As String = ""
            For index2 = 0 To l1.Count - 1
                tstr = tstr & l1.ElementAt(index2) & "{"
                colorMatch.Add(l1.ElementAt(index2), tcor)
            Next
            tstr = tstr.trimEnd("{")
            refMatched = refMatched & "Matching Line Patterns{" & tstr & "}"
            tcor = tcor + 1
        Next
        Return ptable
    End Function

End Class

<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class about
    Implements IExternalCommand
    Implements IExternalApplication
    Function OnStartup(application As Autodesk.Revit.UI.UIControlledApplication) As Result Implements IExternalApplication.OnStartup
        Return Result.Succeeded

    End Function

    Function OnShutdown(application As Autodesk.Revit.UI.UIControlledApplication) As Result Implements IExternalApplication.OnShutdown

    End Function

    ''' <summary>
    ''' When Command.debugAr is set, getsetCurrentZentaDexMenus(True) is called before the about box
    ''' is shown modally.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        If Command.debugAr Then
            Command.getsetCurrentZentaDexMenus(True)
        End If
        Dim dialog As New AboutBox1
        dialog.ShowDialog()
        Return Result.Succeeded

    End Function

End Class
