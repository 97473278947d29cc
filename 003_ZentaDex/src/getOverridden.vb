' Holds two Revit external commands. getOverriddenElements gathers the element ids in the active
' view and keeps those that are hidden or whose graphic overrides differ from a default
' OverrideGraphicSettings. It then selects them and either reveals hidden elements or isolates the
' result. goToSheet finds the sheet that hosts the active view, activates it and selects the
' placement. Schedules are found through their sheet instances, other views through the "Sheet
' Number" parameter, and legends by scanning every sheet's placed views. Each Execute runs
' myDocInit and regularCheckLicense before its work and transStop(True) after it.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB

' Revit API : Add-In wizard : Sample add-in module code ====================================


<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class getOverriddenElements
    Implements IExternalCommand

    ''' <summary>
    ''' These fields are shared so the shared main can reach them. Only mdoc is assigned here, on
    ''' every Execute.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        'ref http://forums.autodesk.com/t5/revit-api/how-to-know-if-a-view-level-has-an-overridden-visibility-and/m-p/3607040
        Dim version = commandData.Application.Application

        Dim uidoc = commandData.Application.ActiveUIDocument
        Dim docu = uidoc.Document
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)

        regularCheckLicense()


        ' transStop(True) after main runs even when main returns early at its "no overrides"
        ' message.
        main()
        transStop(True)
        Return Result.Succeeded

    End Function

    Public Shared Sub main()
        Dim activeView As View = setActiveView()

        Dim elem As Element


        Dim elemIds As List(Of ElementId) = getAllElementIDS()
        Dim hiddenElems As List(Of ElementId) = healthCheck.getHiddenItemsinView(activeView)
        ' The ids returned for the active view are merged into the full id list before the loop
        ' checks each element.
        elemIds = myConcat(elemIds, hiddenElems)

        Dim overrideIDs As New List(Of ElementId)
        Dim hiddenIDs As New List(Of ElementId)
        ' set up a sophisticated override settings to check with
        Dim defaultSetting As New Autodesk.Revit.DB.OverrideGraphicSettings()
        ' Hidden elements skip the override comparison and fall through to the Add below. This
        ' makes every hidden id part of overrideIDs, so hiddenCount never exceeds
        ' overrideIDs.Count.
        Dim hiddenCount As Integer = 0
        For Each elem In myAsElements(elemIds)
            If elem.IsHidden(activeView) Then
                hiddenCount += 1
                hiddenIDs.Add(elem.Id)
            Else
                Dim ogs As OverrideGraphicSettings = activeView.GetElementOverrides(elem.Id)
                ' can we just compare to the default setting?
                If myCompareOverrideGraphics(ogs, defaultSetting, True) Then
                    Continue For
                End If
            End If

            overrideIDs.Add(elem.Id)
        Next
        If overrideIDs.Count = 0 Then
            MsgBox("No elements have an override applied")
            Exit Sub
        End If
        selectElementSet(overrideIDs)
        ' There are three outcomes. If every result is hidden (for example 3 found, 3 hidden),
        ' reveal-hidden mode is enabled without asking. If only some are hidden (for example 5
        ' found, 2 hidden), the user is asked, and on Yes the hidden ids are selected after
        ' revealing. If none are hidden, the results are isolated.
        If hiddenCount > 0 Then
            If hiddenCount = overrideIDs.Count Then
                ' The command uses manual transaction mode, so changing the view is wrapped in
                ' transStart/transStop.
                transStart("Reveal Hidden")
                activeView.EnableRevealHiddenMode()
                transStop(True)
            Else
                If MsgBoxResult.Yes = MsgBox("Selected " & overrideIDs.Count & " elements." & myRepeat(vbNewLine, 2) & "NOTE: " & hiddenCount & " were hidden. This will require Reveal Hidden." & myRepeat(vbNewLine, 2) & "Reveal and Select Hidden Elements?", MsgBoxStyle.YesNo) Then
                    transStart("Reveal Hidden")
                    activeView.EnableRevealHiddenMode()
                    transStop(True)
                    selectElementSet(hiddenIDs)
                End If
            End If
        Else
            transStart("Isolate Overriden Elements")
            isolateElements(activeView, overrideIDs)
            transStop(True)
        End If

    End Sub

End Class

<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.NoCommandData)>
Public Class goToSheet
    Implements IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)
        regularCheckLicense()
        RunMain()
        transStop(True)
        Return Result.Succeeded

    End Function

    ''' <summary>
    ''' Each of the three view kinds (schedule, ordinary view, legend) ends with its own Exit Sub or
    ''' message.
    ''' </summary>
    Sub RunMain()

        setActiveView(mdoc.Document)
        Dim vw As View = mdoc.ActiveView
        ' Only ViewSchedule views take this branch, for example
        ' ViewType.Schedule.
        If TypeOf vw Is ViewSchedule Then
            Dim sched = CType(vw, ViewSchedule)
            Dim ss As List(Of ScheduleSheetInstance) = getScheduleSheetInstances(vw.Document, sched).ToList()
            If ss Is Nothing OrElse ss.Count = 0 Then
                MsgBox("Schedule View is not on a sheet")
                Exit Sub

            ElseIf ss.Count > 1 Then
                Dim data As String = ""
                For Each s In ss
                    Dim si As Integer = s.SegmentIndex
                    Dim idSheet As ElementId = CType(s, Element).OwnerViewId
                    Dim vSheet As ViewSheet = Nothing
                    If idSheet IsNot Nothing Then
                        vSheet = TryCast(myGetElement(idSheet), ViewSheet)
                    End If

                    If vSheet IsNot Nothing Then
                        data &= vSheet.Id.ToString & "{" & vSheet.Name _
                            & "{" & si & "{" & s.Id.ToString() & "}"
                    Else
                        data &= "-1{Not Placed{" & si & "}"

                    End If
                Next
                Dim ans As String = advancedErrorlogbox(data,
                    "Multiple Placements - Select Segment", "Open Sheet",
                    "{", "}", "ID{Sheet Name{Segment{SSID",
                    True, Nothing, True, 1.0, 0, 0, Nothing, False, True, Nothing,
                    True, True, True, "SegPicker", False, True, Nothing, False, Nothing, False)
                ' A return value of "2" is treated as the cancel button.
                If ans = "2" Then Exit Sub ' cancel button
                ' The answer is split into a 2D array, with rows on "}" and columns on "{". Column
                ' 0 is the sheet id and column 3 is the schedule instance id.
                Dim vals = stringToArray(ans, False, "}", "{", -1, -1)
                For row As Integer = 0 To vals.GetUpperBound(0)
                    'col 0 is view Id
                    Dim idVS As New ElementId(CInt(vals(row, 0)))
                    ' A "Not Placed" row has id -1, which equals InvalidElementId, so it is
                    ' skipped and its missing column 3 is never read.
                    If Not idVS.Equals(ElementId.InvalidElementId) Then
                        openView(idVS, Nothing, "", True)
                        selectElements(myIDtoIDList(New ElementId(CInt(vals(row, 3)))))
                    End If
                Next
                Exit Sub
            Else
                ' A single placement activates its owner sheet directly and selects the schedule
                ' instance.
                Dim scheduleSheetInstance As ScheduleSheetInstance = ss.First()
                Dim vSheet As View = CType(CType(vw, Element).Document.GetElement(CType(scheduleSheetInstance, Element).OwnerViewId), View)
                If vSheet IsNot Nothing Then
                    mdoc.ActiveView = vSheet
                    selectElement(scheduleSheetInstance)
                Else
                    MsgBox("Unable to activate sheet")
                End If
                Exit Sub
            End If
        End If

        If Not vw.ViewType.Equals(ViewType.Legend) Then
            ' An empty sheet-number value is taken to mean the view is not placed on any sheet.
            Dim ss As String = GetSetParVal(vw, "Sheet Number", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False)
            If ss.Length > 0 Then
                ' After the sheet is found by number, the viewport showing this view is selected
                ' on it.
                Dim vSheet As View = getSheetByNumber(ss, mdoc.Document, Nothing, True)
                If vSheet IsNot Nothing Then
                    mdoc.ActiveView = vSheet

                    selectElement(getViewViewportOnViewSheet(CType(vSheet, ViewSheet), CType(vw, Element).Id))
                Else
                    MsgBox("Unable to activate sheet " & GetSetParVal(vw, "Sheet Name", "NotSet", False, Nothing, False, Nothing, False, -1, False, False, Nothing, False, False))
                End If
            Else
                MsgBox(myWrap(CType(vw, Element).Name, """", False, False) & " is not on a sheet")
            End If
            Exit Sub
        End If

        ' the new officical way doesn't work for legendViews
        Dim viewSheets As List(Of Element) = (New FilteredElementCollector(mdoc.Document)) _
                .OfClass(GetType(ViewSheet)) _
                .ToElements()

        Dim elements As New List(Of ElementId)
        ' Every sheet's placed views are searched, and the first sheet containing the legend wins.
        ' Later sheets that also show the same legend are ignored.
        For Each v As ViewSheet In viewSheets
            Dim listOfIds As ICollection(Of ElementId) = v.GetAllPlacedViews()
            For Each idView As ElementId In listOfIds

                Dim vv As View = mdoc.Document.GetElement(idView)

                If CType(vv, Element).Id = CType(vw, Element).Id Then
                    mdoc.ActiveView = v
                    selectElement(getViewViewportOnViewSheet(v, CType(vw, Element).Id))
                    Exit Sub
                End If
            Next

        Next
        ' This line is reached only when no sheet lists the legend among its placed views.
        MsgBox(myWrap(CType(vw, Element).Name, """", False, False) & " is not on a sheet")
    End Sub


End Class
