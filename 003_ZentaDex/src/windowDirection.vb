' Writes a compass bearing ("N", "NE", "E" and so on) into a shared text parameter on every window
' and on every exterior wall that is not in a group. When chkDeleteProjParameter returns False,
' the user is asked to confirm before the parameter is added to the shared parameter file and
' bound to the Windows and Walls categories. Each element's facing direction is turned into an
' angle in degrees and added to the rotation of the active project location. angleAsCompassBearing
' then maps the sum to one of eight 45-degree sectors. Grouped elements are counted and reported
' instead of written.
Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes

<Transaction(TransactionMode.Manual)> <Regeneration(RegenerationOption.Manual)> <Journaling(JournalingMode.UsingCommandData)>
Public Class windowDirection
    Implements IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim app = commandData.Application.Application
        Dim doc = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        window()
        transStop(True, False)
    End Function
    Sub window()
        Dim paramName = "WallWindowOrientation_ZentaDex"
        ' Answering anything but Yes leaves the project untouched and ends the command before any
        ' transaction starts.
        If chkDeleteProjParameter(paramName) = False Then
            If MsgBoxResult.Yes <> MsgBox("This command adds the parameter '" & paramName & "' and " & vbNewLine _
                                          & "to your project and then assigns it to the window category." & vbNewLine _
                                          & "If you alter windows then you must run this command again." & vbNewLine _
                                          & vbNewLine _
                                          & "Proceed?", MsgBoxStyle.YesNo) Then Exit Sub
            transStart("Add parameter " & paramName)
            setSharedParameterFileToZentaDex(False, True)
            setSharedParameterFileToZentaDex(False)
            ' The definition is added as a text parameter in the "ZentaDex" group before being
            ' looked up again at the next step and bound to the category set.
            ParameterChkAddSharedParamToFileForge(paramName, "ZentaDex", True)
            ParameterChkAddSharedParamToFileForge(paramName, "ZentaDex", False, , SpecTypeId.[String].Text)
            Dim cats = mdoc.Document.Settings.Categories
            Dim asaCatSet As CategorySet = mdoc.Document.Application.Create.NewCategorySet
            asaCatSet.Insert(cats.Item(BuiltInCategory.OST_Windows))
            asaCatSet.Insert(cats.Item(BuiltInCategory.OST_Walls))

            Dim fd = ParameterGetSharedDefinition(paramName)
            ParameterAssociateToCategories(fd, asaCatSet, True)
            setSharedParameterFileToZentaDex(True)
            transStop(True)
        End If
        ' This is the angle of the project position at the internal origin, converted to degrees.
        ' It is added to every facing angle so bearings follow the project location's rotation.
        Dim partAngle = rad2deg(mdoc.Document.ActiveProjectLocation.GetProjectPosition(New XYZ).Angle)
        Dim catfilter = New ElementCategoryFilter(BuiltInCategory.OST_Windows)
        Dim ids As IList(Of Element) = New FilteredElementCollector(mdoc.Document).WherePasses(catfilter) _
            .WhereElementIsNotElementType().ToElements()
        Dim cnt = 0
        Dim inGroup As Boolean = False
        Dim inGroupCnt = 0
        transStart("Assign Wall Window Orientiations")
        ' Each window is cast to FamilyInstance so that FacingOrientation is available.
        For Each f As FamilyInstance In ids
            ' Elements inside groups are not written; they are only counted for the closing
            ' message.
            If f.GroupId.Equals(ElementId.InvalidElementId) = False Then
                inGroup = True
                inGroupCnt += 1
            Else
                Dim faceAngle = myAngle(f.FacingOrientation, False)
                Dim newName = angleAsCompassBearing(faceAngle + partAngle)
                GetSetParVal(f, paramName, newName)
                cnt += 1
            End If
        Next
        'walls
        catfilter = New ElementCategoryFilter(BuiltInCategory.OST_Walls)
        ids = New FilteredElementCollector(mdoc.Document).WherePasses(catfilter) _
            .WhereElementIsNotElementType().ToElements()
        For Each el As Element In ids
            Dim wallItem = TryCast(el, Wall)
            If wallItem IsNot Nothing Then
                If wallItem.GroupId.Equals(ElementId.InvalidElementId) = False Then
                    inGroup = True
                    inGroupCnt += 1
                Else
                    ' Only wall types whose function is Exterior get a bearing; all other walls
                    ' are passed over without being counted.
                    If wallItem.WallType.Function = WallFunction.Exterior Then       'incase circ wall / curtain / foundation
                        Dim faceAngle = myAngle(wallItem.Orientation, False)
                        Dim newName = angleAsCompassBearing(faceAngle + partAngle)
                        GetSetParVal(wallItem, paramName, newName)
                        cnt += 1
                    End If
                End If
            End If
        Next
        transStop(True)
        Dim s = myRepeat(vbNewLine, 2) + "Assigned directions to " & cnt & " items"
        Dim s2 = ""
        If inGroup = True Then s2 = inGroupCnt & " items in groups were not able to have their directions set."
        MsgBox(paramName & " set for all exterior walls/windows" + s + myRepeat(vbNewLine, 2) + s2)
    End Sub
    ''' <summary>
    ''' First the angle is wrapped into the range 0 to 360. It is then matched to 45-degree sectors
    ''' centred on 0 (E), 90 (N), 180 (W) and 270 (S), with the diagonals between them; cardinal
    ''' bounds are inclusive and diagonal bounds exclusive. For example, 400 wraps to 40, which lies
    ''' between 22.5 and 67.5, giving "NE". An input of -30 wraps to 330, which lies between 292.5
    ''' and 337.5, giving "SE".
    ''' </summary>
    Private Function angleAsCompassBearing(ang As Double, Optional radianValue As Boolean = False) As String
        If radianValue Then ang = rad2deg(ang)
        ' 360 itself is left unchanged and is caught by the first branch as "E".
        Do Until ang <= 360
            ang -= 360
        Loop
        Do Until ang >= 0
            ang += 360
        Loop
        Dim ret = ""
        Dim interval0 = 22.5
        ' This first branch covers both ends of the east sector, 0 to 22.5 and 337.5 to 360.
        If (ang >= 0 And ang <= interval0) Or (ang >= 270 + interval0 * 3) Then
            ret = "E"
        ElseIf ang > interval0 And ang < interval0 * 3 Then
            ret = "NE"
        ElseIf ang >= interval0 * 3 And ang <= interval0 * 5 Then
            ret = "N"
        ElseIf ang > interval0 * 5 And ang < interval0 * 7 Then
            ret = "NW"
        ElseIf ang >= interval0 * 7 And ang <= interval0 * 9 Then
            ret = "W"
        ElseIf ang > interval0 * 9 And ang < interval0 * 11 Then
            ret = "SW"
        ElseIf ang >= interval0 * 11 And ang <= interval0 * 13 Then
            ret = "S"
        ElseIf ang > interval0 * 13 And ang < interval0 * 15 Then
            ret = "SE"
        ElseIf ang >= interval0 * 15 And ang <= interval0 * 17 Then
            ret = "E"
        End If
        Return ret
    End Function
End Class
