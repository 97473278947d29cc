' Shared helpers on Utils that read, filter and write text files, pick an icon bitmap for a Revit
' element, log timestamps, and drive the shared transaction and sub-transaction. The file writers
' share one pattern: an optional backup made by renaming to .bak, optional duplicate filtering
' against the file's existing lines, then a whole-file write or an append. Duplicate filtering
' uses the literal string "Null" as a removal marker, and a counter tracks the upper bound of the
' surviving lines. thumbnail first tries an element type's own preview image, then chooses by the
' element's exact runtime type between a rendered preview, an embedded icon or a blank bitmap. The
' transaction helpers act on MYactiveTrans.trans and MYactiveSubTrans.subtrans: transStartSub
' opens the outer transaction before the sub-transaction, and transSubStop or the rollback helpers
' close them.
Imports System.Diagnostics
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Media.Imaging
Imports ZentaDex.ExtensionsModule
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture

Partial Public Class Utils
#Region "Methods"

    ''' <summary>
    ''' Returns every line of the file. With ignoreCommentLines it returns only the trimmed lines
    ''' that are not blank and do not start with "#". Returns Nothing when the file is missing or
    ''' reading throws.
    ''' </summary>
    Public Shared Function textFileReadLines(ByVal file_Name As String, Optional ByVal ignoreCommentLines As Boolean = False) As String()

        Dim str() As String

        ' An empty name falls back to revit.log in Command.arLogfolder.
        If file_Name = "" Then file_Name = Command.arLogfolder + "revit.log"

        'Make sure the file exists
        If Not File.Exists(file_Name) Then
            ' A missing file is reported only on the console, not in the log, so callers must
            ' handle the Nothing result themselves.
            Console.WriteLine("{0} does not exist.", file_Name)
            Return Nothing
        End If

        Try
            If Not ignoreCommentLines Then
                str = File.ReadAllLines(file_Name)
            Else
                Dim str_list As New List(Of String)

                For Each sr As String In File.ReadAllLines(file_Name)
                    ' AndAlso short-circuits, so Trim()(0) is reached only for lines with visible
                    ' text; indexing an empty string would throw. Example: "  # note" trims to "#
                    ' note" and is skipped, while " a " is kept as "a".
                    If Not String.IsNullOrWhiteSpace(sr) AndAlso Not sr.Trim()(0) = "#" Then
                        str_list.Add(sr.Trim())
                    End If
                Next

                str = str_list.ToArray() 'Return the list if array
            End If
        Catch ex As Exception
            ' After a read failure str was never assigned, so the function returns Nothing once
            ' the error is logged.
            writelog("Failed reading file " & file_Name & vbCrLf & ex.Message & ex.StackTrace, "", False, False, False, False, False, False)
        End Try

        Return str

    End Function

    ''' <summary>
    ''' Rewrites the file without every line that exactly equals an entry of str. The comparison is
    ''' whole-line and case-sensitive.
    ''' </summary>
    Public Shared Function textFileRemoveLines(ByVal file_Name As String, ByVal str As String(), Optional ByVal unicode As Boolean = False) As Boolean
        Dim arrayupper As Integer
        Dim strings() As String

        If File.Exists(file_Name) Then
            strings = File.ReadAllLines(file_Name)
            ' arrayupper starts at the last index and drops by one for each removed line, so it
            ' ends as the upper bound of the kept lines. Example: 5 lines with 2 matches gives 4 -
            ' 2 = 2, which sizes an array of 3.
            arrayupper = strings.GetUpperBound(0)
            For j = 0 To strings.GetUpperBound(0)
                Dim found As Boolean = False
                For i As Integer = 0 To str.GetUpperBound(0)
                    If str(i) = strings(j) Then
                        ' The marker "Null" flags the line for the copy loop below, which skips
                        ' every entry equal to "Null", including a file line that already read
                        ' Null.
                        strings(j) = "Null"
                        found = True
                        Exit For
                    End If
                Next
                If found Then
                    arrayupper = arrayupper - 1
                End If
            Next

        End If

        ' When every line was removed, the file is replaced by a single empty line rather than
        ' being deleted.
        If arrayupper < 0 Then
            File.WriteAllLines(file_Name, {""})
            Return True
        End If

        Try
            Dim new_strings(arrayupper) As String
            ' new_strings_index counts only the lines kept, while j walks every original line, so
            ' the two indexes drift apart after each skip.
            Dim new_strings_index As Integer = 0 'Seperate index for the skips (array needs skip, but new does not)
            For j = 0 To strings.GetUpperBound(0)
                If Not strings(j) = "Null" Then
                    new_strings(new_strings_index) = strings(j)
                    new_strings_index += 1
                End If
            Next
            ' Lines end in CRLF, as the file is written and split everywhere else.
            If unicode = True Then
                ' Encoding.Unicode writes UTF-16 little-endian. The trailing vbCrLf ends the last
                ' line too, matching what File.WriteAllLines would produce.
                File.WriteAllText(file_Name, String.Join(vbCrLf, new_strings) & vbCrLf, System.Text.Encoding.Unicode)
            Else
                File.WriteAllText(file_Name, String.Join(vbCrLf, new_strings) & vbCrLf)
            End If
            Return True
        Catch ex As Exception
            ' Write failures are shown in a message box, not logged, and reported to the caller as
            ' False.
            MsgBox("Failed writing string() to file " & file_Name & vbCrLf & ex.Message & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' file_Name is ByRef so that, with incrementName, the caller learns the name actually written.
    ''' </summary>
    Public Shared Function textFileWrite(ByRef file_Name As String, ByVal str As String, Optional ByVal append As Boolean = False, Optional ByVal noDuplicates As Boolean = False, Optional ByVal backup As Boolean = False, Optional unicode As Boolean = False,
                                         Optional incrementName As Boolean = False) As Boolean

        If backup AndAlso File.Exists(file_Name) Then
            ' The text after the last dot is replaced, so report.txt is backed up as report.bak.
            Dim bak As String = file_Name.Substring(0, file_Name.LastIndexOf(".")) + ".bak"
            ' An old backup is deleted first because File.Move throws when the destination already
            ' exists.
            If File.Exists(bak) Then IO.File.Delete(bak)
            IO.File.Move(file_Name, bak)
        End If

        If noDuplicates Then
            Dim currentContent As String = ""
            If File.Exists(file_Name) Then currentContent = File.ReadAllText(file_Name)
            ' The check is a substring test on the whole content, not per line: if str appears
            ' anywhere in the file, nothing is written and True is returned. An empty str is
            ' always contained, so it is never written in this mode.
            If currentContent.Contains(str) Then Return True
        End If

        If incrementName AndAlso File.Exists(file_Name) Then 'Increment name if required and file exists
            Dim i As Integer = 1
            Dim dir As String = getFileNameOrPath(file_Name, True, False)
            Dim fname As String = getFileNameOrPath(file_Name, False, False)
            ' Counts i up from 1 until no file named with the "[i]" prefix exists, so the first
            ' free name is [1], then [2], and so on.
            While File.Exists(dir + "\" + "[" + i.ToString + "]" + fname)
                i += 1
            End While
            file_Name = dir + "\" + "[" + i.ToString + "]" + fname
        End If

        Try
            ' The non-append branch replaces the whole file; the append branch creates the file if
            ' it does not exist.
            If Not append Then
                If unicode Then
                    File.WriteAllText(file_Name, str, System.Text.Encoding.Unicode)
                Else
                    File.WriteAllText(file_Name, str)
                End If
            Else
                If unicode Then
                    File.AppendAllText(file_Name, str, System.Text.Encoding.Unicode)
                Else
                    File.AppendAllText(file_Name, str)
                End If

            End If
            Return True
        Catch ex As Exception
            MsgBox("Failed writing string to file " & file_Name & vbCrLf & ex.Message & ex.StackTrace)
            Return False
        End Try

    End Function

    ''' <summary> Writes an array of strings to a text file, each item on a separate line </summary>
    Public Shared Function textFileWrite(ByVal file_Name As String, ByVal str As String(), Optional ByVal append As Boolean = False, Optional ByVal noDuplicates As Boolean = False, Optional ByVal backup As Boolean = False,
                                         Optional unicode As Boolean = False) As Boolean
        'Backup file
        If backup AndAlso File.Exists(file_Name) Then
            Dim bak As String = file_Name.Substring(0, file_Name.LastIndexOf(".")) + ".bak"
            If File.Exists(bak) Then IO.File.Delete(bak)
            IO.File.Move(file_Name, bak)
        End If
        ' As in textFileRemoveLines, arrayupper ends as the upper bound of the items still to be
        ' written after duplicates are marked.
        Dim arrayupper As Integer = str.GetUpperBound(0)
        If noDuplicates And File.Exists(file_Name) Then
            Dim strings() As String = File.ReadAllLines(file_Name)
            For j = 0 To strings.GetUpperBound(0)
                Dim found As Boolean = False
                For i As Integer = 0 To str.GetUpperBound(0)
                    If str(i) = strings(j) Then
                        ' Arrays are reference types, so this marker is written into the caller's
                        ' array, and the caller sees "Null" in place of each duplicate after the
                        ' call.
                        str(i) = "Null"
                        found = True
                        Exit For
                    End If
                Next
                If found Then
                    arrayupper = arrayupper - 1
                End If
            Next

        End If

        ' When every item is already in the file, nothing is written and the call still counts as
        ' a success.
        If arrayupper < 0 Then
            Return True
        End If

        Try
            ' The overwrite path runs only when no item was removed. Any removal routes to the
            ' append branch, so a non-append call with duplicates appends the remaining items
            ' instead of replacing the file.
            If Not append AndAlso arrayupper = str.GetUpperBound(0) Then
                If unicode Then
                    File.WriteAllLines(file_Name, str, System.Text.Encoding.Unicode)
                Else
                    File.WriteAllLines(file_Name, str)
                End If
            Else 'Append
                ' The array is sized from the surviving count. Example: str = {a, b, c} with b
                ' already present gives arrayupper 1, so the result is {a, c}.
                Dim new_strings(arrayupper) As String
                Dim new_strings_index As Integer = 0 'Seperate index for the skips (array needs skip, but new does not)
                For j = 0 To str.GetUpperBound(0)
                    If Not str(j) = "Null" Then
                        new_strings(new_strings_index) = str(j)
                        new_strings_index += 1
                    End If
                Next
                If unicode Then
                    File.AppendAllLines(file_Name, new_strings, System.Text.Encoding.Unicode)
                Else
                    File.AppendAllLines(file_Name, new_strings)
                End If

            End If
            Return True
        Catch ex As Exception
            MsgBox("Failed writing string() to file " & file_Name & vbCrLf & ex.Message & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes a 2-D array as lines: each row becomes one line with its cells separated by sepField.
    ''' Rows are then filtered and written the same way as in the String() overload.
    ''' </summary>
    Public Shared Function textFileWrite(ByVal file_Name As String, ByVal strA As String(,), Optional ByVal append As Boolean = False, Optional ByVal noDuplicates As Boolean = False, Optional ByVal backup As Boolean = False,
                                         Optional unicode As Boolean = False, Optional ByVal sepField As String = vbTab, Optional ByVal sepRow As String = vbCrLf) As Boolean
        'Backup file
        If backup AndAlso File.Exists(file_Name) Then
            Dim bak As String = file_Name.Substring(0, file_Name.LastIndexOf(".")) + ".bak"
            If File.Exists(bak) Then IO.File.Delete(bak)
            IO.File.Move(file_Name, bak)
        End If
        Dim arrayupper As Integer = strA.GetUpperBound(0)
        Dim strs(strA.GetUpperBound(0)) As String
        For r As Integer = 0 To strA.GetUpperBound(0)
            Dim str As String = ""
            For c As Integer = 0 To strA.GetUpperBound(1)
                ' sepField is added after every cell, including the last, and trimEnd on the next
                ' line is applied to that trailing separator.
                str = str & strA(r, c) & sepField
            Next 'Field loop
            strs(r) = ExtensionsModule.trimEnd(str, sepField)
        Next 'Row loop

        ' Both operands are Booleans, so the non-short-circuit And still gives the right result;
        ' File.Exists is simply always evaluated.
        If noDuplicates And File.Exists(file_Name) Then
            Dim linesInFile() As String = File.ReadAllLines(file_Name)
            For j = 0 To linesInFile.GetUpperBound(0)
                Dim found As Boolean = False
                For i As Integer = 0 To strs.GetUpperBound(0)
                    If strs(i) = linesInFile(j) Then
                        strs(i) = "Null"
                        found = True
                        Exit For
                    End If
                Next
                If found Then
                    arrayupper = arrayupper - 1
                End If
            Next

        End If

        If arrayupper < 0 Then
            Return True
        End If

        Try
            ' The comparison is against strA's row bound, so the overwrite path runs only when no
            ' row was marked as a duplicate.
            If Not append AndAlso arrayupper = strA.GetUpperBound(0) Then
                If unicode Then
                    File.WriteAllLines(file_Name, strs, System.Text.Encoding.Unicode)
                Else
                    ' ASCII encoding replaces any character outside 7-bit ASCII with "?", so
                    ' Unicode text must be written with unicode = True.
                    File.WriteAllLines(file_Name, strs, System.Text.Encoding.ASCII)
                End If
            Else 'Append
                Dim new_strings(arrayupper) As String
                Dim new_strings_index As Integer = 0 'Seperate index for the skips (array needs skip, but new does not)
                For j = 0 To strs.GetUpperBound(0)
                    ' Only the append branch drops rows that are blank or whitespace; the
                    ' overwrite branch writes them as empty lines.
                    If Not strs(j) = "Null" And Not String.IsNullOrWhiteSpace(strs(j)) Then
                        new_strings(new_strings_index) = strs(j)
                        new_strings_index += 1
                    End If
                Next
                ' Skipped blank rows leave unfilled Nothing slots at the end, which would
                ' otherwise be appended as empty lines. Example: 3 rows, 1 blank gives 2 filled,
                ' so the array is shrunk to bounds 0 to 1. If every row is blank, ReDim to -1
                ' yields an empty array.
                ReDim Preserve new_strings(new_strings_index - 1)
                If unicode Then
                    File.AppendAllLines(file_Name, new_strings, System.Text.Encoding.Unicode)
                Else
                    File.AppendAllLines(file_Name, new_strings, System.Text.Encoding.ASCII)
                End If

            End If
            Return True
        Catch ex As Exception
            MsgBox("Failed writing string() to file " & file_Name & vbCrLf & ex.Message & ex.StackTrace)
            Return False
        End Try
    End Function
    ''' <summary> Gets the width of a text note </summary>
    ''' <param name="tnote">Text to be measured</param>
    ''' <param name="v">The view the text is placed in</param>
    ''' <returns>Returns the width of the text</returns>
    Public Shared Function textNoteWidth(ByVal tnote As TextNote, Optional ByVal v As Autodesk.Revit.DB.View = Nothing) As Double
        ' The result comes straight from the note's own Width property.
        Return tnote.Width
    End Function
    ''' <summary>
    '''Produces an icon for a number of element types
    ''' </summary>
    Public Shared Function thumbnail(ByVal ee As Element, ByVal iconsize As Integer) As Drawing.Bitmap
        ' Apart from a Nothing element, every path ends with a Bitmap, falling back to a blank one
        ' of iconsize × iconsize.
        If ee Is Nothing Then Return Nothing
        Dim thumb As Bitmap
        Dim et As ElementType = TryCast(ee, ElementType)

        If et IsNot Nothing Then
            ' Any ElementType that has a preview image returns it immediately; the type-based
            ' selection below is reached only when there is no preview.
            thumb = et.GetPreviewImage(New System.Drawing.Size(iconsize, iconsize))
            If thumb IsNot Nothing Then Return thumb
        End If

        Try
            'Exprimental
            Select Case ee.GetType
                ' Select Case on GetType compares Type objects for equality, so only exact runtime
                ' types match. A subclass of a listed type falls through to Case Else.
                Case GetType(ImportInstance), GetType(Autodesk.Revit.DB.Instance), GetType(RevitLinkInstance)
                    Dim path As String = getXRefPath(ee, "")
                    ' When no path is found, Exit Select skips the rendering, and the blank-bitmap
                    ' fallback at the end applies.
                    If path Is Nothing Then Exit Select
                    Dim bmpSource As BitmapSource = getBitMapSourceFromFile(path, iconsize)
                    ' The rendered image is written to a fixed tmpico.jpg in the log folder, and
                    ' each call overwrites it.
                    Dim imagePath As String = Command.arLogfolder + "tmpico.jpg"
                    Using fileStr As New FileStream(imagePath, FileMode.Create)
                        Dim encoder As New JpegBitmapEncoder With
                                {
                                    .FlipHorizontal = False, .FlipVertical = False,
                                    .QualityLevel = 100, .Rotation = Rotation.Rotate0
                                }
                        encoder.Frames.Add(BitmapFrame.Create(bmpSource))
                        encoder.Save(fileStr)
                        ' The stream is rewound so that Image.FromStream reads the JPEG just
                        ' written instead of starting at its end.
                        fileStr.Position = 0
                        Using img As Image = Image.FromStream(fileStr)
                            ' New Bitmap(img) copies the pixels into an independent bitmap, which
                            ' stays valid after img and the file stream are disposed by the Using
                            ' blocks.
                            Return New Bitmap(img)
                        End Using
                    End Using

                Case GetType(ImageType)
                    Dim path As String = TryCast(ee, ImageType).Path
                    If path Is Nothing Then Exit Select
                    Dim bmpSource As BitmapSource = getBitMapSourceFromFile(path, iconsize)
                    Dim imagePath As String = Command.arLogfolder + "tmpico.jpg"
                    Using fileStr As New FileStream(imagePath, FileMode.Create)
                        Dim encoder As New JpegBitmapEncoder With
                                {
                                    .FlipHorizontal = False, .FlipVertical = False,
                                    .QualityLevel = 100, .Rotation = Rotation.Rotate0
                                }
                        encoder.Frames.Add(BitmapFrame.Create(bmpSource))
                        encoder.Save(fileStr)
                        fileStr.Position = 0
                        Using img As Image = Image.FromStream(fileStr)
                            Return New Bitmap(img)
                        End Using
                    End Using
                Case GetType(Family) 'Here we get the first preview from the family types

                    Dim fam As Family = ee
                    Dim pFamSymbIds As ISet(Of ElementId) = fam.GetFamilySymbolIds()
                    For Each eid As ElementId In pFamSymbIds
                        ' Both branches exit the loop, so only the first id the set yields is
                        ' tried; if it has no preview, a blank bitmap is used rather than trying
                        ' the next symbol.
                        thumb = DirectCast(fam.Document.GetElement(eid), FamilySymbol).GetPreviewImage(New System.Drawing.Size(iconsize, iconsize))
                        If thumb IsNot Nothing Then
                            Exit For
                        Else
                            thumb = New Drawing.Bitmap(iconsize, iconsize)
                            Exit For
                        End If
                    Next
                    Exit Select

                Case GetType(FamilySymbol)
                    thumb = CType(ee, FamilySymbol).GetPreviewImage(New System.Drawing.Size(iconsize, iconsize))

                Case GetType(FamilyInstance)
                    thumb = CType(ee, FamilyInstance).Symbol.GetPreviewImage(New System.Drawing.Size(iconsize, iconsize))


                    'TextNotes, Annotations
                Case GetType(TextNote), GetType(AnnotationSymbol), GetType(AnnotationSymbolType), GetType(RoomTag), GetType(RoomTagType)
                    ' GetEmbeddedBitmap loads the named icon from Command; its result can be
                    ' replaced by the blank fallback at the end if it comes back Nothing.
                    thumb = Command.GetEmbeddedBitmap("arText.ico")

                Case GetType(Autodesk.Revit.DB.Architecture.Room)

                    thumb = Command.GetEmbeddedBitmap("arRoom.ico")

                Case GetType(DimensionType), GetType(Dimension)

                    thumb = Command.GetEmbeddedBitmap("arDimAligned.ico")

                Case GetType(FillPatternElement)

                    thumb = Command.GetEmbeddedBitmap("arFillPattern.ico")

                Case GetType(ModelLine)
                    thumb = Command.GetEmbeddedBitmap("arModelLine.ico")

                Case GetType(ModelText)

                    thumb = Command.GetEmbeddedBitmap("arModelText.ico")

                Case GetType(Mullion), GetType(MullionType)

                    thumb = Command.GetEmbeddedBitmap("arMullion.ico")

                Case GetType(BeamSystem)

                    thumb = Command.GetEmbeddedBitmap("arStructuralBeamSystem.ico")
                Case GetType(RevitLinkType)

                    thumb = Command.GetEmbeddedBitmap("arRevitLink.ico")

                Case GetType(SpotDimension)

                    thumb = Command.GetEmbeddedBitmap("arSpotCoordinate.ico")

                Case GetType(ImportInstance)

                    thumb = Command.GetEmbeddedBitmap("arCADLink.ico")

                Case GetType(FillPatternElement), GetType(FilledRegion)
                    thumb = Command.GetEmbeddedBitmap("arFillPattern.ico")

                Case GetType(CurtainGrid)

                    thumb = Command.GetEmbeddedBitmap("arCurtainGrid.ico")
                Case GetType(Autodesk.Revit.DB.Panel)

                    thumb = Command.GetEmbeddedBitmap("arPanel.ico")
                Case GetType(ViewSchedule)

                    thumb = Command.GetEmbeddedBitmap("arViewSchedule.ico")
                Case GetType(ImageView)

                    thumb = Command.GetEmbeddedBitmap("arViewRender.ico")
                Case GetType(TextElementType), GetType(LineAndTextAttrSymbol), GetType(TextNoteType)

                    thumb = Command.GetEmbeddedBitmap("arText.ico")
                Case GetType(LevelType)

                    thumb = Command.GetEmbeddedBitmap("arLevel.ico")

                Case GetType(Autodesk.Revit.DB.View), GetType(ViewSection), GetType(ViewDrafting), GetType(ViewSheet), GetType(ViewPlan), GetType(TableView), GetType(View3D)

                    Dim v As Autodesk.Revit.DB.View = TryCast(ee, Autodesk.Revit.DB.View)
                    ' View templates get the template icon and return at once, regardless of their
                    ' ViewType.
                    If v.IsTemplate Then
                        thumb = Command.GetEmbeddedBitmap("arViewTemplate.ico")
                        Return thumb
                    End If
                    Select Case v.ViewType
                        ' These view types leave thumb unset, so they end with the blank bitmap.
                        Case ViewType.ProjectBrowser
                            Exit Select
                        Case CType(9, ViewType)
                            Exit Select
                        Case ViewType.AreaPlan
                            thumb = Command.GetEmbeddedBitmap("arViewAreaPlan.ico")
                        Case ViewType.CeilingPlan
                            thumb = Command.GetEmbeddedBitmap("arViewCeiling.ico")
                        Case ViewType.ColumnSchedule
                            thumb = Command.GetEmbeddedBitmap("arViewSchedule.ico")
                        Case ViewType.CostReport
                            thumb = Command.GetEmbeddedBitmap("arViewSchedule.ico")
                        Case ViewType.Detail
                            thumb = Command.GetEmbeddedBitmap("arViewDrafting.ico")
                        Case ViewType.DraftingView
                            thumb = Command.GetEmbeddedBitmap("arViewDrafting.ico")
                        Case ViewType.DrawingSheet
                            thumb = Command.GetEmbeddedBitmap("arViewSheet.ico")
                        Case ViewType.Elevation
                            thumb = Command.GetEmbeddedBitmap("arViewElevation.ico")
                        Case ViewType.EngineeringPlan
                            thumb = Command.GetEmbeddedBitmap("arViewPlan.ico")
                        Case ViewType.FloorPlan
                            thumb = Command.GetEmbeddedBitmap("arViewPlan.ico")
                        Case ViewType.Legend
                            thumb = Command.GetEmbeddedBitmap("arViewLegend.ico")
                        Case ViewType.LoadsReport
                            thumb = Command.GetEmbeddedBitmap("arViewSchedule.ico")
                        Case ViewType.PanelSchedule
                            thumb = Command.GetEmbeddedBitmap("arViewSchedule.ico")
                        Case ViewType.PresureLossReport
                            thumb = Command.GetEmbeddedBitmap("arViewSchedule.ico")
                        Case ViewType.Rendering
                            thumb = Command.GetEmbeddedBitmap("arViewRender.ico")
                        Case ViewType.Report
                            thumb = Command.GetEmbeddedBitmap("arViewSchedule.ico")
                        Case ViewType.Schedule
                            thumb = Command.GetEmbeddedBitmap("arViewSchedule.ico")
                        Case ViewType.Section
                            thumb = Command.GetEmbeddedBitmap("arViewSection.ico")
                        Case ViewType.ThreeD
                            thumb = Command.GetEmbeddedBitmap("arView3d.ico")
                        Case ViewType.Walkthrough
                            thumb = Command.GetEmbeddedBitmap("arViewWalkThrough.ico")
                    End Select

                ' Unhandled types get a blank bitmap, and their type name is logged so that new
                ' cases can be identified.
                Case Else
                    thumb = New Drawing.Bitmap(iconsize, iconsize)
                    writelog(ee.GetType.Name, "", False, False, False, False, False, False)
            End Select
        Catch ex As Exception
            ' On any exception the element's name and type are logged, and execution continues to
            ' the blank-bitmap fallback.
            writelog("Icon creation failed for " & ee.Name & ":" & ee.GetType.Name, "", False, False, False, False, False, False)
        End Try

        If thumb Is Nothing Then thumb = New Drawing.Bitmap(iconsize, iconsize)

        Return thumb

    End Function

    ''' <summary> Write the current time to the log file </summary>
    ''' <param name="str">String to add as the label to the timestamp</param>
    ''' <returns>Returns the current time</returns>
    Public Shared Function timestamp(Optional ByVal str As String = "",
                                     Optional ByVal prevDate As Date = #1/1/2015#, Optional proc As Process = Nothing) As Date
        ' The default date 1/1/2015 is a sentinel meaning "no previous time"; passing it, or
        ' omitting prevDate, suppresses the elapsed-seconds text.
        Dim prevDateStr As String = ""
        If Not prevDate.Equals(#1/1/2015#) Then
            ' DateDiff with DateInterval.Second counts whole seconds between the two times.
            ' Example: a previous time of 10:00:00 and a current time of 10:00:45 gives "Seconds
            ' elapsed: 45".
            prevDateStr = "Seconds elapsed: " & DateDiff(DateInterval.Second, prevDate, Date.Now).ToString
        End If
        writelog(prevDateStr & vbCrLf & str & ": " & Date.Now.ToString, "", False, False, False, False, False, False)
        ' With a process given, outofhours.logP adds a memory entry under the given label after
        ' the timestamp line.
        If proc IsNot Nothing Then outofhours.logP(proc, "Memory in Use, Memory Change: ")
        ' Date.Now is read again here, so the returned time can be a little later than the one
        ' logged; pass it back as prevDate to time the next step.
        Return Date.Now
    End Function

    Public Shared Function transSubRollBack() As Boolean
        ' Rolls back only a sub-transaction that exists and is Started. Returns False when there
        ' is nothing to roll back or RollBack throws, and leaves the outer transaction untouched.
        If MYactiveSubTrans.subtrans IsNot Nothing AndAlso MYactiveSubTrans.subtrans.GetStatus = TransactionStatus.Started Then
            Try
                MYactiveSubTrans.subtrans.RollBack()
                Return True
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary> Roll back transaction, does not fail if transaction hasn't started </summary>
    Public Shared Function transRollBack(Optional ByVal all As Boolean = True) As Boolean
        ' With no sub-transaction running, only the outer transaction is rolled back, and only if
        ' it has started. Otherwise the sub-transaction is rolled back first, then the outer one
        ' when all is True.
        If Not MYactiveSubTrans.subtrans.GetStatus = TransactionStatus.Started Then
            If MYactiveTrans.trans.GetStatus = TransactionStatus.Started Then MYactiveTrans.trans.RollBack()
        Else
            Try
                ' Exceptions from either rollback are swallowed, and the function returns True in
                ' every case.
                MYactiveSubTrans.subtrans.RollBack()
            Catch ex As Exception

            End Try
            Try
                If all = True Then MYactiveTrans.trans.RollBack()
            Catch ex As Exception

            End Try

        End If
        Return True
    End Function

    ''' <summary>
    ''' Start sub transaction. Also starts transaction if it has not been started already.
    ''' </summary>
    Public Shared Function transStartSub(Optional ByVal name As String = "ZentaDex") As Boolean
        ' If the stored document is no longer valid, setActiveDoc is called to refresh it before
        ' any transaction is touched.
        If Not MYactiveDoc.doc.IsValidObject Then setActiveDoc()

        ' With no outer transaction object, no branch returns, so the function returns the Boolean
        ' default, False.
        If Not MYactiveTrans.trans Is Nothing Then
            If MYactiveTrans.trans.HasStarted Then
                ' An already running sub-transaction is treated as success, so repeated calls do
                ' not throw.
                If MYactiveSubTrans.subtrans.HasStarted Then 'Cant start a started subtrans
                    Return True
                Else
                    MYactiveSubTrans.subtrans.Start()
                    Return True
                End If
            Else
                ' The outer transaction must be started before the sub-transaction, because Revit
                ' sub-transactions only run inside an open transaction. The name is set here
                ' because this is the only place the outer transaction is started.
                MYactiveTrans.trans.SetName(name)
                MYactiveTrans.trans.Start()
                MYactiveSubTrans.subtrans.Start()
                ' True is returned only when the document reports itself modifiable after both
                ' starts; otherwise execution falls out of the function and returns False.
                If (MYactiveDoc.doc.IsModifiable) Then Return True
            End If
        End If
    End Function

    Public Shared Function transSubStop(Optional all As Boolean = False, Optional ByRef refFailed As Boolean = Nothing) As Boolean
        ' Commits only a sub-transaction that exists and is Started. When there is nothing to
        ' commit, the call counts as a success, with refFailed False. A commit exception returns
        ' False and sets refFailed True.
        If MYactiveSubTrans.subtrans IsNot Nothing AndAlso MYactiveSubTrans.subtrans.GetStatus = Autodesk.Revit.DB.TransactionStatus.Started Then
            Try
                MYactiveSubTrans.subtrans.Commit()
                refFailed = False
                Return True
            Catch ex As Exception
                refFailed = True
                Return False
            End Try
        Else
            refFailed = False
            Return True
        End If

    End Function
#End Region
End Class
