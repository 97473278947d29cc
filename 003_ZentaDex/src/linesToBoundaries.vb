' Converts lines picked in the active plan view into room boundary lines, area boundary lines or
' both, and can delete the picked lines afterwards. Execute sets up the shared document state and
' runs the license check. It then hands control to main. Main loops: it shows the options dialog,
' lets the user pick batches of lines, and collects each batch into one curve array. Each kind of
' boundary is created in its own transaction on a sketch plane that is made once and reused for
' the rest of the run.
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports System.IO
Imports Autodesk.Revit.UI.Selection
Imports Line = Autodesk.Revit.DB.Line
Imports ZentaDex.Utils
Imports Autodesk.Revit

<Autodesk.Revit.Attributes.TransactionAttribute(Autodesk.Revit.Attributes.TransactionMode.Manual),
     Autodesk.Revit.Attributes.RegenerationAttribute(Autodesk.Revit.Attributes.RegenerationOption.Manual),
     Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class linesToBoundaries
    Implements IExternalCommand
    ''' <summary>
    ''' Shared, so the UI document set in Execute stays reachable from other code. Main itself
    ''' reaches the document through MYactiveUIDoc and MYactiveDoc instead.
    ''' </summary>
    Public Shared mdoc As Autodesk.Revit.UI.UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        Dim app As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim doc As Autodesk.Revit.DB.Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument 'v2018 UIDoc vs Autodesk.Revit.DB.Document above

        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()

        main()

        ' Called after main returns on every path, including its early Exit Sub cases.
        transStop(True, False, False)

    End Function
    Private Sub main()

        Dim theview As Autodesk.Revit.DB.View = setActiveView()
        ' Tests the type name rather than one ViewType value, so floor, ceiling, area and
        ' engineering plans all pass, while sections and 3D views stop here.
        If Not theview.ViewType.ToString.Contains("Plan") Then
            MsgBox("Active view must be a plan view")
            Exit Sub
        End If

        Dim theSketchPLane As Autodesk.Revit.DB.Plane
        mySketchPlane(theview, theSketchPLane)
        ' Stays empty until the first conversion, then both room and area conversions reuse it for
        ' the rest of this command run.
        Dim rbsp As Autodesk.Revit.DB.SketchPlane = Nothing

        Dim frm As New linesToBoundariesForm

        'if in area plan (or WD id = AEC Area Scheme Legend)
        If Not theview.ViewType.ToString.ToLower.Contains("area") Then
            ' Runs after the form's constructor has loaded the stored settings, so a saved Areas
            ' choice cannot re-enable area output in a non-area view.
            frm.cbAreas.Checked = False
            frm.cbAreas.Enabled = False
            frm.ToolTip1.SetToolTip(frm.cbAreas, "Area boundaries can only be created in Area Plans")
        End If

        'for identifying linear boundaries instead of multiple lines around boundary
        Dim selFilter As ISelectionFilter = New anyLineSelectionFilter

        ' Each OK starts a picking round, and Cancel ends the command. After a round ends by Esc
        ' or an empty pick, the dialog shows again so the options can be changed.
        Do While (frm.ShowDialog() = DialogResult.OK)

            Dim theReferences As List(Of Autodesk.Revit.DB.Reference)

' The jump at the end of each conversion returns here, so the user keeps picking new batches with
' the same options until pressing Esc.
doselectlines:
            Try
                theReferences = MYactiveUIDoc.uidoc.Selection.PickObjects(
                                         ObjectType.Element, selFilter,
                                        "Select lines to convert")
            Catch ex As Exception
                'exit on Esc
                GoTo nextstep
            End Try

            If theReferences.Count = 0 Then GoTo nextstep

            Dim rmBoundaryLineIDs As New List(Of Autodesk.Revit.DB.ElementId)
            Dim rmBoundaryLines As New CurveArray

            'Use the References collection to fetch elements and perform
            'whichever operations are needed

            For Each theRef As Autodesk.Revit.DB.Reference In theReferences
                'set up boundary line to be added to rooms later
                rmBoundaryLineIDs.Add(theRef.ElementId)
                ' The ID was already kept even if the element is not a curve element, so such an
                ' element is deleted but adds no boundary.
                Dim ModelBoundaryCurve = TryCast(MYactiveDoc.doc.GetElement(theRef.ElementId),
                                             Autodesk.Revit.DB.CurveElement)
                If ModelBoundaryCurve IsNot Nothing Then
                    rmBoundaryLines.Append(ModelBoundaryCurve.GeometryCurve)
                End If
            Next

            If frm.cbRooms.Checked Then
                transStart("Convert to Room Lines")
                If rbsp Is Nothing Then
                    rbsp = SketchPlane.Create(MYactiveDoc.doc, theSketchPLane)
                End If
                ' All picked curves go into one call, while the area branch below creates one
                ' boundary line per curve.
                MYactiveDoc.doc.Create.NewRoomBoundaryLines(
                    rbsp, rmBoundaryLines, setActiveView)
                transStop()
            End If

            If frm.cbAreas.Checked Then
                If theview.ViewType = ViewType.AreaPlan Then 'Area plan
                    transStart("Convert to Area Boundaries")
                    If rbsp Is Nothing Then
                        rbsp = SketchPlane.Create(MYactiveDoc.doc, theSketchPLane)
                    End If
                    For Each edge As Curve In rmBoundaryLines
                        MYactiveDoc.doc.Create.NewAreaBoundaryLine(
                        rbsp, edge, setActiveView)
                    Next
                    transStop()
                Else
                    MsgBox("Unable to create Area boundaries in this view.")
                    ' Leaves main entirely, not just this round. Room lines made earlier in this
                    ' round stay, and the picked lines are not deleted.
                    Exit Sub
                End If
            End If

            If frm.cbDelete.Checked Then
                transStart("Delete Lines")
                ' Runs only after both conversions, whose curves were already copied into
                ' rmBoundaryLines before these elements are removed.
                MYactiveDoc.doc.Delete(rmBoundaryLineIDs)
                transStop()
            End If
            ' Counts picked references, not boundaries made. For example, 5 picks that include one
            ' non-curve element still report 5, though only 4 boundaries were made.
            MsgBox("Converted " & theReferences.Count & " lines")
            GoTo doselectlines

' Reached on Esc or an empty pick. Falling through to Loop reopens the dialog.
nextstep:
        Loop
    End Sub
End Class
