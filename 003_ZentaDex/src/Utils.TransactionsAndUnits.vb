' Shared helpers for the Utils class that start and commit Revit transactions, convert values
' between Revit internal units (decimal feet) and project units, trim and quote strings, hide
' categories in a view, read schedule and view-set data, and write a log file. transStart and
' transStop work as a pair around edits, sharing the transaction objects held in MYactiveTrans and
' MYactiveSubTrans. unitsNativetoProj calls that pair itself when no transaction is active,
' because its fallback path writes a temporary project parameter. The unit helpers read the units
' of MYactiveDoc.doc, so that document must be set before they run.
Imports System.ComponentModel
Imports System.IO
Imports System.Management
Imports System.Reflection
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.IFC
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Autodesk.Revit.DB.Structure

Partial Public Class Utils
    ''' <summary>
    ''' Returns True once the active document can be edited. It reuses a running main transaction,
    ''' or starts the shared main transaction (named by name), or, when one is already running and
    ''' notSubtrans is False, the shared subtransaction. With notSubtrans True, an already
    ''' modifiable document is accepted as is and no subtransaction is started.
    ''' </summary>
    Public Shared Function transStart(Optional ByVal name As String = "ZentaDex", Optional ByVal notSubtrans As Boolean = False) As Boolean
        If MYactiveTrans.trans IsNot Nothing Then 'transaction exists
            If MYactiveTrans.trans.HasStarted Then
                Return True
            End If
        End If
        ' If reading the cached document throws, it is refreshed through setActiveDoc, and the
        ' checks below run against the refreshed copy.
        Try
            If MYactiveDoc.doc.IsModifiable And notSubtrans Then
                Return True
            End If
        Catch ex As Exception
            Call setActiveDoc()
        End Try
        If Not MYactiveDoc.doc.IsValidObject Then 'try refreshing our copy of the document
            Call setActiveDoc()
        End If
        If MYactiveDoc.doc.IsModifiable And notSubtrans Then
            Return True
        End If
        ' This status check dereferences MYactiveTrans.trans outside any Try, so a transaction
        ' object is expected to exist by this point.
        If MYactiveTrans.trans.GetStatus <> TransactionStatus.Started Then
            MYactiveTrans.trans.SetName(name)
            Try
                ' A document that is already modifiable means some transaction is open, so True is
                ' returned without starting the shared one.
                If MYactiveDoc.doc.IsModifiable Then
                    Return True
                End If
                Call MYactiveTrans.trans.Start()
                If MYactiveDoc.doc.IsModifiable Then
                    Return True
                End If
                ' Second attempt: the transaction is set up again through initTrans(True), renamed
                ' and started.
                Call initTrans(True)
                MYactiveTrans.trans.SetName(name)
                Call MYactiveTrans.trans.Start()
                If MYactiveDoc.doc.IsModifiable Then
                    Return True
                Else
                    Call MsgBox("Unable to start transaction")
                    Return False
                End If
            Catch ex As Exception
                Try
                    ' Last resort: a fresh Transaction on the current document replaces the shared
                    ' one.
                    MYactiveTrans.trans = New Transaction(MYactiveDoc.doc, name)
                    Call MYactiveTrans.trans.Start()
                    If MYactiveDoc.doc.IsModifiable Then
                        Return True
                    Else
                        Call MsgBox("Unable to start transaction")
                        Return False
                    End If
                Catch ex2 As Exception
                    Call MsgBox("Error starting transaction" & ex.Message & ex.StackTrace)
                    Return False
                End Try
            End Try
        ElseIf notSubtrans Then
            ' The main transaction is running and the caller asked for no subtransaction, so only
            ' modifiability decides the result.
            If MYactiveDoc.doc.IsModifiable Then
                Return True
            Else
                Call MsgBox("Unable to start sub transaction")
                Return False
            End If
        ElseIf MYactiveSubTrans.subtrans.GetStatus <> TransactionStatus.Started Then
            Try
                ' The main transaction is running, so a subtransaction is opened inside it; if
                ' Start throws, a new SubTransaction on the current document replaces the shared
                ' one.
                Call MYactiveSubTrans.subtrans.Start()
                If MYactiveDoc.doc.IsModifiable Then
                    Return True
                Else
                    Call MsgBox("Unable to start subtransaction")
                    Return False
                End If
            Catch ex As Exception
                Try
                    MYactiveSubTrans.subtrans = New SubTransaction(MYactiveDoc.doc)
                    Call MYactiveSubTrans.subtrans.Start()
                    If MYactiveDoc.doc.IsModifiable Then
                        Return True
                    Else
                        Call MsgBox("Unable to start subtransaction")
                        Return False
                    End If
                Catch ex2 As Exception
                    Call MsgBox("Error starting transaction" & ex.Message & ex.StackTrace)
                    Return False
                End Try
            End Try
        Else
            ' Both the main transaction and the subtransaction are already running.
            Return True
        End If

    End Function
    ''' <summary>
    ''' Commits the subtransaction if it is running. If a subtransaction object exists but is not
    ''' running and onlySubTrans is False, it commits the main transaction instead. With all True,
    ''' the main transaction is committed in every case. Any failed commit sets refFailed rather
    ''' than throwing.
    ''' </summary>
    Public Shared Function transStop(Optional ByVal all As Boolean = False,
                                     Optional ByVal onlySubTrans As Boolean = False,
                                     Optional ByRef refFailed As Boolean = False) As Boolean
        If MYactiveSubTrans.subtrans IsNot Nothing Then
            If MYactiveSubTrans.subtrans.GetStatus <> TransactionStatus.Started Then
                If Not onlySubTrans Then
                    If MYactiveTrans.trans.GetStatus = TransactionStatus.Started Then
                        Try
                            If MYactiveTrans.trans IsNot Nothing Then
                                If MYactiveTrans.trans.HasStarted Then
                                    Call MYactiveTrans.trans.Commit()
                                End If
                            End If
                        Catch ex As Exception
                            refFailed = True
                        End Try
                    End If
                End If
            Else
                ' Only the subtransaction is committed here, so the main transaction stays open
                ' unless all is True.
                Try
                    If MYactiveSubTrans.subtrans IsNot Nothing Then
                        If MYactiveSubTrans.subtrans.HasStarted Then
                            Call MYactiveSubTrans.subtrans.Commit()
                        End If
                    End If
                Catch ex As Exception
                    refFailed = True
                End Try
            End If

        End If
        ' With all False and no subtransaction object, the block above does nothing, so this is
        ' the only path that commits the main transaction in that state.
        If all Then
            Try
                If MYactiveTrans.trans IsNot Nothing Then
                    If MYactiveTrans.trans.HasStarted Then
                        Call MYactiveTrans.trans.Commit()
                    End If
                End If
            Catch ex As Exception
                refFailed = True
            End Try
        End If
    End Function
    ''' <summary>
    ''' Drops rCharsAtEnd characters from the right, e.g. "abcdef" with 2 gives "abcd"; a count
    ''' above the length makes Left's length negative, which throws. Null or whitespace input is
    ''' returned unchanged.
    ''' </summary>
    Public Shared Function triml(ByVal s1 As String, ByVal rCharsAtEnd As Integer) As String
        If String.IsNullOrWhiteSpace(s1) Then
            Return s1
        End If
        Dim l As Integer = Len(s1)
        Return Microsoft.VisualBasic.Left(s1, l - rCharsAtEnd)
    End Function 'trim from right  
    ''' <summary>
    ''' Drops the first lCharsAtStart characters, e.g. "abcdef" with 2 gives "cdef". A count above
    ''' the length throws from Substring.
    ''' </summary>
    Public Shared Function trimR(ByVal s1 As String, ByVal lCharsAtStart As Integer) As String
        If String.IsNullOrWhiteSpace(s1) Then
            Return s1
        End If
        Return s1.Substring(lCharsAtStart)

    End Function 'employs .net functionality which is different than Microsoft.VisualBasic left and right functions
    ''' <summary>
    ''' Keeps Len - lCharsAtStart + 1 characters from the right, so it drops one character fewer
    ''' than trimR, e.g. "abcdef" with 2 gives "bcdef".
    ''' </summary>
    Public Shared Function trimRold(ByVal s1 As String, ByVal lCharsAtStart As Integer) As String
        Dim l As Integer = Len(s1)
        Return Microsoft.VisualBasic.Right(s1, l - lCharsAtStart + 1)
    End Function 'trim beginning of string
    '--------------getting part number from the fabrication part name 
    Public Shared Function trimStringtoNumber(str As String) As String
        ' Returns the first run of digits, "-", "." or "+" in the trimmed text, e.g. "ELBOW 90
        ' DEG" gives "90" and "P-12.5A" gives "-12.5". Text with no such character, or blank text,
        ' gives "0".
        If String.IsNullOrWhiteSpace(str) Then Return "0"
        str = str.Trim()

        Dim ls As Integer = -1
        Dim le As Integer = str.Length

        Dim i As Integer = 0
        For Each c As Char In str
            Dim lac As Integer = Microsoft.VisualBasic.Asc(c)
            ' And binds tighter than Or, so this reads as a digit 48-57, or the codes 45, 46 or
            ' 43.
            If lac >= 48 And lac <= 57 Or lac = 45 Or lac = 46 Or lac = 43 Then
                If ls = -1 Then ls = i

            Else
                If ls <> -1 Then
                    ' The run ended at the previous character. Mid is 1-based, hence ls + 1, e.g.
                    ' "AB12C" gives ls=2, le=3, Mid(str, 3, 2) = "12".
                    le = i - 1
                    Return Microsoft.VisualBasic.Mid(str, ls + 1, le - ls + 1)
                End If
            End If
            i += 1
        Next

        If ls = -1 Then Return "0"
        ' The run reaches the end of the string. le is Length here, one past the last index, so
        ' the Mid length is one too many and Mid simply stops at the end.
        Return Microsoft.VisualBasic.Mid(str, ls + 1, le - ls + 1)


    End Function
    ''' <summary>
    ''' Converts an internal value to project units by one of three paths. It uses a direct
    ''' UnitUtils conversion when a spec or target unit is given, a per-unit formula when the spec
    ''' is length, and otherwise a temporary project parameter on the project information element.
    ''' </summary>
    Public Shared Function unitsNativetoProj(ByVal val As String,
                                             Optional ByVal valType As ForgeTypeId = Nothing,
                                             Optional ByVal fullFeetInchAccuracy As Boolean = True,
                                             Optional ByVal decimalFeet As Boolean = True,
                                             Optional ByVal altToUnits As ForgeTypeId = Nothing) As String
        If String.IsNullOrWhiteSpace(val) Then
            ' The Integer 0 is returned through the String return type as "0".
            Return 0
        End If
        If valType IsNot Nothing Then
            Dim pdut As ForgeTypeId = getProjectDisplayUnitType(Nothing, valType)
            ' The string is narrowed to its first character, so only values starting with a digit
            ' take this shortcut. A leading "-" falls through to the parameter path below.
            If Char.IsNumber(val) Then
                Return UnitUtils.ConvertFromInternalUnits(CDbl(val), pdut)
            End If
        End If
        If altToUnits IsNot Nothing Then
            Return UnitUtils.ConvertFromInternalUnits(CDbl(val), altToUnits)
        End If
        If valType Is Nothing Then
            valType = SpecTypeId.Length
        End If
        ' Length values follow the document's length format unit. Feet returns the value
        ' unchanged, and Inches multiplies by 12, e.g. "1.5" gives "18".
        If valType.Equals(SpecTypeId.Length) Then
            Dim outputunitsNative As ForgeTypeId = MYactiveDoc.doc.GetUnits().GetFormatOptions(SpecTypeId.Length).GetUnitTypeId
            If outputunitsNative = UnitTypeId.Meters Then
                Return feetToMeter(CDbl(val), False).ToString
            ElseIf outputunitsNative = UnitTypeId.MetersCentimeters Then
                Return feetToMeter(CDbl(val), False).ToString
            ElseIf outputunitsNative = UnitTypeId.Centimeters Then
                Return feetToCentimetre(CDbl(val), False).ToString
            ElseIf outputunitsNative = UnitTypeId.Millimeters Then
                Return feetToMM(CDbl(val), False).ToString
            ElseIf outputunitsNative = UnitTypeId.Feet Then
                Return val 'ver23
            ElseIf outputunitsNative = UnitTypeId.FeetFractionalInches Then
                ' With fullFeetInchAccuracy False this branch does nothing and control falls
                ' through to the temporary parameter path below.
                If Not fullFeetInchAccuracy Then

                ElseIf Not decimalFeet Then
                    Return decimalFeettoFeetandInches(CDbl(val))
                Else
                    Return val 'if is native revit double value - returns decimal feet
                End If
            ElseIf outputunitsNative = UnitTypeId.Inches Then
                Return (CDbl(val) * 12).ToString 'ver23
            Else
                ' Length units not listed above produce Nothing.
                Return Nothing
            End If
        End If
        ' A transaction is started only when none is active, and it is stopped again at the end,
        ' so callers inside an open transaction keep it.
        Dim transActive As Boolean = isTransActive()
        Dim neg As Boolean = False
        ' Every "-" is removed, not only a leading one, and the sign is restored after the first
        ' write, e.g. "-12" is written as "12" and then as "-12".
        If val.Chars(0) = "-" Then
            neg = True
        End If
        If val.Contains("-") Then
            val = val.Replace("-", "")
        End If
        If Not transActive Then
            Call transStart("ValueHandler", False)
        End If
        Dim p As Element = GetProjectInfoElem(MYactiveDoc.doc, MYactiveApp.app)
        ' The temporary parameter name is unique per spec type: "tmpZentaDex-" followed by the
        ' ForgeTypeId text.
        Dim s As String = "tmpZentaDex-" & valType.ToString
        ' The parameter is created or checked for this spec type before GetSetParVal uses it on
        ' the project information element p.
        Call chkCreateSharedProjectParameterAndAssociateToProjectOrCatsForge(s, True, valType, True, Nothing, True, True, Nothing, "", False, BuiltInParameterGroup.INVALID, False, "")
        Call GetSetParVal(p, s, val, False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)
        If neg Then
            val = "-" & val
        End If
        Call GetSetParVal(p, s, val, False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
        ' The string from this last call, made with the placeholder "NotSet", becomes the result.
        Dim f As String = GetSetParVal(p, s, "NotSet", False, Nothing, True, Nothing, False, -1, False, False, Nothing, False, False)

        If Not transActive Then
            ' With all False, transStop commits the main transaction only when a subtransaction
            ' object exists and is not running.
            Call transStop(False, False, False)
        End If
        Return f
    End Function
    ''' <summary>
    ''' Converts an internal value to unittype, or to the project display unit, and rounds it.
    ''' Math.Round rounds midpoints to even, e.g. 2.125 with 2 places gives 2.12.
    ''' </summary>
    Public Shared Function unitsNativetoProjDisplay(ByVal val As String,
                                                    Optional ByVal unittype As ForgeTypeId = Nothing,
                                                    Optional ByVal decimalplaces As Integer = 2) As String
        If unittype = Nothing Then
            unittype = getProjectDisplayUnitType(Nothing, Nothing)
        End If
        Dim conv As Double = UnitUtils.ConvertFromInternalUnits(CDbl(val), unittype)
        ' The internal value is converted to unittype and rounded to decimalplaces.
        Return System.Math.Round(conv, decimalplaces).ToString
    End Function
    ''' <summary>
    ''' Converts a project-unit value to internal units. Empty input gives "0".
    ''' </summary>
    Public Shared Function unitsProjtoNative(ByVal val As String,
                                             Optional ByVal unittype As ForgeTypeId = Nothing) As String
        If String.IsNullOrEmpty(val) Then
            Return "0"
        End If
        If unittype = Nothing Then
            unittype = getProjectDisplayUnitType(Nothing, Nothing)
        End If
        Try
            Dim pdut As ForgeTypeId = getProjectDisplayUnitType(Nothing, unittype)
            ' CDbl fails on text such as feet-and-inch strings, which sends control to the handler
            ' below.
            Return UnitUtils.ConvertToInternalUnits(CDbl(val), pdut)
        Catch ex As Exception
            Dim UnitInDouble As Double
            ' The fallback always parses as length with the document's units, e.g. 1' 6" gives 1.5
            ' feet. If parsing fails, a message is shown and the function returns Nothing.
            If UnitFormatUtils.TryParse(MYactiveDoc.doc.GetUnits(),
                                        SpecTypeId.Length, val, UnitInDouble) Then
                Return UnitInDouble
            Else
                Call MsgBox("Failed conversion")
            End If

        End Try

    End Function  'converts feet and inch string to double native feet decimal value 
    ''' <summary>
    ''' Hides walls, levels, dimensions and reference categories in vInt, and text notes when the
    ''' family is a profile family. Reading OwnerFamily requires a family document.
    ''' </summary>
    Public Shared Function viewcleanup(vInt As Autodesk.Revit.DB.View, doc As Autodesk.Revit.DB.Document) As Boolean
        Dim t As Transaction = New Transaction(doc, "ViewCleanup")
        Dim tWasStarted As Boolean = False
        ' A transaction is started, and later committed, only when the caller has none open.
        If doc.IsModifiable = False Then
            t.Start()
            tWasStarted = True
        End If
        'Get the objects to Hide
        Dim sCategories As Categories = doc.Settings.Categories
        Dim oCat As Category
        Dim scatstring As String = Nothing
        For Each oCat In sCategories
            If oCat.AllowsVisibilityControl(vInt) Then
                scatstring = oCat.Name
                If oCat.Visible(vInt) Then
                    ' Like is a pattern match, so any category name containing "eferen", such as
                    ' "Reference Planes" or "Reference Lines", is hidden too.
                    If scatstring = "Walls" OrElse scatstring Like "*eferen*" OrElse scatstring = "Dimensions" OrElse scatstring = "Levels" Then
                        oCat.Visible(vInt) = False
                    End If
                End If
            End If
        Next

        If doc.OwnerFamily.FamilyCategory.Id.IntegerValue = BuiltInCategory.OST_ProfileFamilies Then
            Dim RefNotes As Category = doc.Settings.Categories(BuiltInCategory.OST_TextNotes)
            If RefNotes IsNot Nothing Then
                RefNotes.Visible(vInt) = False
            End If
        End If

        If tWasStarted Then t.Commit()

    End Function
    ''' <summary>
    ''' Scans the schedule's fields in order and stops at the first whose schedulable field equals
    ''' sfld. A schedule with no fields gives False.
    ''' </summary>
    Public Shared Function viewScheduleHasField(vs As Autodesk.Revit.DB.ViewSchedule, sfld As Autodesk.Revit.DB.SchedulableField) As Boolean
        Dim vsd As ScheduleDefinition = vs.Definition
        For x As Integer = 0 To vsd.GetFieldCount - 1
            If vsd.GetField(x).GetSchedulableField.Equals(sfld) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Collects view Ids in the set's enumeration order. An empty set gives an empty list.
    ''' </summary>
    Public Shared Function viewSettoIDs(vs As Autodesk.Revit.DB.ViewSet) As List(Of Autodesk.Revit.DB.ElementId)
        Dim out As New List(Of Autodesk.Revit.DB.ElementId)
        For Each v As Autodesk.Revit.DB.View In vs

            out.Add(v.Id)
        Next
        Return out
    End Function
    ''' <summary>
    ''' Quotes text in CSV style. Text with no quotes is wrapped, e.g. abc gives "abc". Text already
    ''' wrapped in quotes keeps a single outer pair, with inner quotes doubled. Any other text has
    ''' its quotes doubled and is then wrapped.
    ''' </summary>
    Public Shared Function wrap(ByVal s1 As String, Optional ByVal addTrailChar As Boolean = False, Optional WrapAtCommas As Boolean = False, Optional trailChar As String = ",") As String
        If s1 Is Nothing Then s1 = ""
        If InStr(s1, Chr(34)) = 0 Then 'no inner quotes in the string
            s1 = Chr(34) & s1 & Chr(34) 'wrap the beginning and end with a quote
        ElseIf s1.IndexOf(Chr(34)) = 0 And s1.LastIndexOf(Chr(34)) = s1.Length - 1 Then
            s1 = s1.TrimStart(Chr(34)).TrimEnd(Chr(34))
            s1 = s1.Replace(Chr(34), Chr(34) & Chr(34)) 'double up inner quotes
            s1 = Chr(34) & s1 & Chr(34)
        Else
            s1 = s1.Replace(Chr(34), Chr(34) & Chr(34)) 'double up inner quotes
            s1 = Chr(34) & s1 & Chr(34)
        End If
        If WrapAtCommas Then
            ' Each comma closes and reopens the quotes, splitting "a,b" into "a","b". This
            ' includes commas that were inside the original text.
            s1 = s1.Replace(",", Chr(34) & "," & Chr(34))
        End If
        If addTrailChar Then
            s1 = s1 & trailChar
        End If
        Return s1
    End Function
    ''' <summary>
    ''' Wraps in quotes without doubling inner ones, unlike wrap, e.g. a"b gives "a"b". Text already
    ''' quoted at both ends keeps a single outer pair. Null input gives an empty pair of quotes.
    ''' </summary>
    Public Shared Function wrapA(ByVal s1 As String, Optional addSplit As Boolean = False, Optional splitChar As String = "{") As String
        If InStr(s1, Chr(34)) = 0 Then 'no inner quotes in the string
            s1 = Chr(34) & s1 & Chr(34) 'wrap the beginning and end with a quote
        Else 'ver 24
            If s1.IndexOf(Chr(34)) = 0 And s1.LastIndexOf(Chr(34)) = s1.Length - 1 Then
                s1 = s1.Trim(Chr(34))
            End If
            s1 = Chr(34) & s1 & Chr(34) 'wrap the beginning and end with a quote
        End If
        If addSplit Then
            s1 = s1 & splitChar
        End If
        Return s1
        'for use to wrap strings within a string when inside an array
    End Function
    Public Shared Function writelog(ByVal mess As String, Optional logfile As String = "", Optional overwrite As Boolean = False, Optional promptToOverwrite As Boolean = False, Optional noMaxFileSize As Boolean = False, Optional silent As Boolean = False, Optional raiseMsgBox As Boolean = False, Optional openFile As Boolean = False) As Boolean
        If logfile = "" Then logfile = Command.arLogfolder & "revit.log"
        ' Calling with openFile and no message only opens the log and reports False, without
        ' writing.
        If openFile And String.IsNullOrEmpty(mess) Then
            Call ArNotepad(logfile)
            Return False
        End If
        Dim ok As Boolean = True
        If raiseMsgBox Then
            Call MsgBox(mess)
        End If
        If Not overwrite Then 'we are in the appendText scenario
            If File.Exists(logfile) Then 'and the file exists
                ' Appends start on a new line only when there is already a file to follow.
                mess = vbCr & vbLf & mess
            End If
        End If
        ' A missing file is created by AppendAllText only when its folder exists; otherwise the
        ' write is refused with ok False.
        If Not File.Exists(logfile) Then
            'do we have a folder to write to? if not, calling File.appendAllTezt willl throw an exception
            Dim folder As String = getFileNameOrPath(logfile, True, False)
            If Directory.Exists(folder) Then
                File.AppendAllText(logfile, mess)
                ok = True
            Else
                Call MsgBox("Folder " & folder & " does not exist.")
                ok = False
            End If

        Else
            If overwrite = False Then
                Dim fileCheck As FileInfo
                fileCheck = My.Computer.FileSystem.GetFileInfo(logfile)
                ' In append mode a log over 1,000,000 bytes is replaced by this message alone,
                ' unless noMaxFileSize is set.
                If Not noMaxFileSize And fileCheck.Length > 1000000 Then
                    Try
                        File.WriteAllText(logfile, mess)
                        ok = True
                    Catch ex As Exception
                        Call MsgBox("Unable to overwrite " & logfile & ". Close it and try again if you have it open.")
                        ok = False ' So we want to raise just msg to try again on fail such as from a program calling upon this one
                    End Try
                Else
                    Try
                        File.AppendAllText(logfile, mess)
                        ok = True
                    Catch ex As Exception
                        Call MsgBox("Unable to append text to " & logfile & ". Close it and try again if you have it open.")
                        ok = False
                    End Try
                End If
            Else 'we are writing to a new file (or overwriting)
                If Not promptToOverwrite Then
                    Try
                        File.WriteAllText(logfile, mess)
                        ok = True
                    Catch ex As Exception
                        Call MsgBox("Unable to overwrite " & logfile & ". Close it and try again if you have it open.")
                        ok = False ' So we want to raise just msg to try again on fail such as from a program calling upon this one
                    End Try
                Else
                    ' Declining the prompt leaves the file untouched and returns False.
                    If MsgBox("File " & logfile & " exists. Overwrite?", vbYesNo) = MsgBoxResult.Yes Then
                        File.WriteAllText(logfile, mess)
                        ok = True
                    Else
                        Call MsgBox("Unable to overwrite " & logfile & ". Close it and try again if you have it open.")
                        ok = False
                    End If

                End If

            End If

        End If
        If openFile Then
            ' The log opens after writing, whichever branch ran.
            Call ArNotepad(logfile)
        End If
        Return ok
    End Function


End Class
