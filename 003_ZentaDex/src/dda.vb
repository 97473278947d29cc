' Fills in accessibility clearance figures on each door instance that has a ClearWidth parameter,
' then shows a report. Execute initialises the shared document, runs the license check, calls
' processDoors, and finally calls transStop. processDoors reads each door's approach flags, picks
' a mode for the external and the internal side, asks ddaVals for the figures, and writes them
' back to door parameters. ddaVals returns its results through the Shared fields L, WH and WL, and
' reads WallTHickness from the same place. Each call's results must therefore be read before the
' next call overwrites them.
Option Strict Off
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB.Architecture

<Attributes.Transaction(Attributes.TransactionMode.Manual), Attributes.Journaling(Attributes.JournalingMode.NoCommandData)>
Public Class dda
    Implements IExternalCommand
    ''' <summary>
    ''' mdoc is the document processDoors works on. WL, WH and L hold the latest ddaVals results,
    ''' and WallTHickness is its input for sliding doors.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Shared WL, WH, L, WallTHickness As Double
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim uiapp As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        processDoors()
        transStop()
        Return Result.Succeeded
    End Function
    Public Shared Sub processDoors()
        ' Every figure below is in millimetres, so the routine stops unless the project unit name
        ' contains "millim".
        If getsetProjectUnits.ToLower.Contains("millim") = False Then
            MsgBox("This command requires project units of Millimeters. Aborting routine.")
            Exit Sub
        End If
        Dim myfilter As New ElementCategoryFilter(BuiltInCategory.OST_Doors)
        Dim doc As Document = mdoc.Document
        ' Collects placed door instances only; door types are left out.
        Dim doors As IList(Of Element) = New FilteredElementCollector(doc).WherePasses(myfilter).WhereElementIsNotElementType.ToElements
        Dim log As String = "DDA Doors processing log{"
        log &= Now() & vbNewLine
        log &= "  Mode 1 - Hinge / Slide side Approach" & vbNewLine
        log &= "  Mode 2 - Latch side Approach" & vbNewLine
        log &= "  Mode 3 - Either side Approach" & vbNewLine
        log &= "  Mode 4 - Front Approach" & vbNewLine & vbNewLine
        log &= "  Measurements are D, L, WH, and WL, as defined in AS1428.1" & vbNewLine
        Dim ccount As Integer = 0
        For Each dr As FamilyInstance In doors
            Try
                ' Doors without ClearWidth, and nested instances that have a SuperComponent, jump
                ' to nextDoor without being counted. An exception here is only logged, and the
                ' door is then processed.
                If chkParExists(dr, "ClearWidth") Then
                    If dr.SuperComponent IsNot Nothing Then
                        writelog("  Item has a super component. Probably a door handle.")
                        GoTo nextDoor
                    End If
                Else
                    writelog("  Door does not have ClearWidth parameter.")
                    GoTo nextDoor
                End If
            Catch ex As Exception
                writelog(ex.Message & ex.StackTrace)
            End Try
            writelog("DDA : " & dr.Symbol.Family.Name & ":" & dr.Name & ":" & myParameter(dr, "Mark").AsValueString)
            ccount += 1
            Dim room1Name As String = ""
            Dim room2Name As String = ""
            Dim createdPhase As Phase = myGetElement(dr.CreatedPhaseId)
            Dim room1 As Room = myGetRoom(dr, roomType.FromRoom, False)
            Dim room2 As Room = myGetRoom(dr, roomType.ToRoom, False)
            If room1 IsNot Nothing Then room1Name = room1.Name
            If room2 IsNot Nothing Then room2Name = room2.Name
            ' Fields are separated by '{', the same delimiter passed to advancedErrorlogbox, so
            ' each line becomes a row under the Item{Mode{D{L{WH{WL header.
            log &= vbNewLine & dr.Symbol.Family.Name & "{" & dr.Name & "{" & myParameter(dr, "Mark").AsString & "{From: "
            log &= room1Name & "{To: " & room2Name & vbNewLine
            Dim bi As BuiltInParameter = (BuiltInParameter.DOOR_WIDTH)
            Dim dpar As Parameter = dr.get_Parameter(bi)
            ' Copies the built-in door width into the Width parameter. If that throws, the rest of
            ' this door is skipped, although it has already been counted.
            Try
                Dim dum As String = GetSetParVal(dr, "Width", dpar.AsValueString)
            Catch ex As Exception
                Continue For
            End Try

            ' The flags are read as strings. With Option Strict Off they are tested as Booleans
            ' below, where a nonzero numeric string such as "1" counts as True.
            Dim intLatch As String = GetSetParVal(dr, "DDA_IntLatch")
            Dim intHinge As String = GetSetParVal(dr, "DDA_IntHinge")
            Dim intFront As String = GetSetParVal(dr, "DDA_IntFront")
            Dim extLatch As String = GetSetParVal(dr, "DDA_ExtLatch")
            Dim extHinge As String = GetSetParVal(dr, "DDA_ExtHinge")
            Dim extFront As String = GetSetParVal(dr, "DDA_ExtFront")
            Dim CWidth As String = GetSetParVal(dr, "ClearWidth")
            Dim storedWallThickness As String = GetSetParVal(dr, "WallThickness")
            WallTHickness = CDbl(storedWallThickness)
            ' A nonzero host wall thickness that differs from the stored one replaces it and is
            ' written back to the door. For example, a stored 110 on a 90 mm wall becomes 90.
            Dim ahost As Double = getwallThickness(dr.Host)
            If WallTHickness <> ahost And ahost <> 0 Then
                Dim dum As String = GetSetParVal(dr, "WallThickness", ahost)
                WallTHickness = ahost
            End If
            Dim slide As Integer = 0
            ' InStr returns a position, and any nonzero position counts as True. A family name
            ' containing "SLD" marks a slider (1), one also containing "CAV" marks a cavity slider
            ' (2), and anything else is hinged (0).
            If InStr(dr.Symbol.Family.Name, "SLD") Then
                slide = 1
                log &= "Sliding door - Have added Wall Thickness{" & WallTHickness & "{values as appopriate" & vbNewLine
                If InStr(dr.Symbol.Family.Name, "CAV") Then
                    slide = 2
                    log &= "Cavity sliding door" & vbNewLine
                End If
            Else
                log &= "Hinged Door" & vbNewLine
                slide = 0
            End If
            Dim Mode As Integer = 0
            ' Hinge and latch together give mode 3 and clear the front flag on the door. Otherwise
            ' the first set flag wins, in the order hinge, latch, front.
            If extHinge And extLatch Then
                Mode = 3
                Dim dumx As String = GetSetParVal(dr, "DDA_ExtFront", "0")
                extFront = dumx
            ElseIf extHinge Then
                Mode = 1
            ElseIf extLatch Then
                Mode = 2
            ElseIf extFront Then
                Mode = 4
            End If
            If extHinge Or extLatch Or extFront Then
                ' CWidth is converted to Double, and the Boolean result is not used. The shared L,
                ' WH and WL are logged and stored straight away, before the internal call replaces
                ' them.
                ddaVals(CWidth, False, Mode, slide)
                log &= "External{Mode " & Mode.ToString & "{" & CWidth.ToString & "{" & L.ToString & "{" & WH.ToString & "{" & WL.ToString & vbNewLine
                Dim dumx As Boolean = GetSetParVal(dr, "DDA_WL", WL)
                dumx = GetSetParVal(dr, "DDA_WH", WH)
                dumx = GetSetParVal(dr, "DDA_LExt", L)
            End If
            ' Mode is not reset here, but if no internal flag is set the block below does not run,
            ' so a leftover external mode is never used.
            If intHinge And intLatch Then
                Mode = 3
                Dim dumx As String = GetSetParVal(dr, "DDA_IntFront", "0")
                intFront = dumx
            ElseIf intHinge Then
                Mode = 1
            ElseIf intLatch Then
                Mode = 2
            ElseIf intFront Then
                Mode = 4
            End If
            If intHinge Or intLatch Or intFront Then
                ddaVals(CWidth, True, Mode, slide)
                log &= "Internal{Mode " & Mode.ToString & "{" & CWidth.ToString & "{" & L.ToString & "{" & WH.ToString & "{" & WL.ToString & vbNewLine
                Dim dumx As String = GetSetParVal(dr, "DDA_WLint", WL)
                dumx = GetSetParVal(dr, "DDA_WHint", WH)
                dumx = GetSetParVal(dr, "DDA_Lint", L)
            End If
nextDoor:
        Next
        ' When no door passed the ClearWidth checks, a message is shown and no report is produced.
        If ccount = 0 Then
            MsgBox("No DDA doors found")
            Exit Sub
        End If
        log = "Processed doors = " & ccount & myAddRet("") & log
        advancedErrorlogbox(log, "DDA Doors Report", "OK", "{", vbCr, "Item{Mode{D{L{WH{WL", , "PROCESS DDA DOORS")
    End Sub

    ''' <summary>
    ''' Sets the Shared L, WH and WL for one side of a door, and returns True only when CWidth is at
    ''' least 850. Hinged doors (Slide 0) use separate external and internal tables. Sliding doors
    ''' use one table for both sides, with a wall thickness allowance added. A Mode outside 1 to 4
    ''' matches no Case and leaves the previous values in place.
    ''' </summary>
    Public Shared Function ddaVals(ByVal CWidth As Double, ByVal IntExt As Boolean, ByVal Mode As Integer, Optional Slide As Integer = 0) As Boolean
        If Slide = 0 Then
            If IntExt = False Then
                Select Case Mode
                    Case 1
                        WL = 340
                        ' For widths from 850 to 1000, the rten curve value is overwritten by a
                        ' straight-line interpolation across 50 mm bands. CWidth 920 falls in the
                        ' second band: L = Int(-25*20/50+1185) = 1175, and WH = 1410-920 = 490.
                        L = rten(1782.24357927072 * 0.999550519929477 ^ CWidth)
                        WH = 1410 - CWidth
                        If CWidth >= 850 And CWidth < 900 Then
                            L = Int(-35 * (CWidth - 850) / 50 + 1220)
                        ElseIf CWidth >= 900 And CWidth < 950 Then
                            L = Int(-25 * (CWidth - 900) / 50 + 1185)
                        ElseIf CWidth >= 950 And CWidth <= 1000 Then
                            L = Int(-20 * (CWidth - 950) / 50 + 1160)
                        End If
                    Case 2
                        WL = 660
                        ' The latch side has its own curve and bands. CWidth 870 gives L =
                        ' Int(-30*20/50+1240) = 1228 and WH = 1090-870 = 220.
                        L = rten(1870.46656125008 * 0.999515346844417 ^ CWidth)
                        WH = 1090 - CWidth
                        If CWidth >= 850 And CWidth < 900 Then
                            L = Int(-30 * (CWidth - 850) / 50 + 1240)
                        ElseIf CWidth >= 900 And CWidth < 950 Then
                            L = Int(-35 * (CWidth - 900) / 50 + 1210)
                        ElseIf CWidth >= 950 And CWidth <= 1000 Then
                            L = Int(-20 * (CWidth - 950) / 50 + 1175)
                        End If
                    Case 3
                        ' Mode 3 takes the latch-side WL and L, combined with the hinge-side WH.
                        WL = 660
                        L = rten(1870.46656125008 * 0.999515346844417 ^ CWidth)
                        WH = 1410 - CWidth
                        If CWidth >= 850 And CWidth < 900 Then
                            L = Int(-30 * (CWidth - 850) / 50 + 1240)
                        ElseIf CWidth >= 900 And CWidth < 950 Then
                            L = Int(-35 * (CWidth - 900) / 50 + 1210)
                        ElseIf CWidth >= 950 And CWidth <= 1000 Then
                            L = Int(-20 * (CWidth - 950) / 50 + 1175)
                        End If
                    Case 4
                        WL = 510
                        L = 1450
                        WH = 0
                End Select
            Else
                ' Internal hinged figures are fixed, except WH in modes 1 and 3, which shrinks as
                ' the door widens: CWidth 900 gives 1510-900 = 610.
                Select Case Mode
                    Case 1
                        WL = 900
                        L = 1670
                        WH = 1510 - CWidth
                    Case 2
                        WL = 900
                        L = 1670
                        WH = 110
                    Case 3
                        WL = 900
                        L = 1670
                        WH = 1510 - CWidth
                    Case 4
                        WL = 530
                        L = 1450
                        WH = 110
                End Select
            End If

        Else

            Dim WTArr As Double
            ' Ordinary sliders add the wall thickness, capped at 300, while cavity sliders add
            ' nothing.
            If Slide = 1 Then
                WTArr = WallTHickness
                If WTArr > 300 Then WTArr = 300
            Else
                WTArr = 0
            End If

            writelog("External slider wall thickness allowance: " & WTArr.ToString)

            Select Case Mode
                Case 1
                    L = 1280
                    WL = 395
                    WH = 1510 - CWidth
                Case 2
                    WL = 660
                    L = 1230
                    WH = 180
                    If CWidth < 900 Then WH = 185
                Case 3
                    WL = 660
                    L = 1280
                    WH = 1510 - CWidth
                Case 4
                    WL = 530
                    ' Subtracting WTArr here cancels the addition below, so mode 4 keeps L at 1450
                    ' while WL and WH still grow.
                    L = 1450 - WTArr
                    WH = 0
            End Select

            ' The allowance is added to all three results. A slider in a 350 mm wall gets WTArr
            ' 300, so mode 2 at CWidth 870 ends with WL 960, L 1530 and WH 485.
            L += WTArr
            WL += WTArr
            WH += WTArr

        End If

        If CWidth < 850 Then
            ddaVals = False
        Else
            ddaVals = True
        End If
    End Function
    Public Shared Function rten(ByVal val As Double) As Double
        ' Moves up to the next multiple of 5: 1203 gives Int(241.6)*5 = 1205. An exact multiple
        ' also moves up, so 1200 gives 1205.
        rten = Int(val / 5 + 1) * 5
    End Function

End Class
