' Revit external command that moves geometry between a topography surface and picked elements. It
' can drape model lines onto the surface, draw the surface's triangle edges or outline as model
' lines, move surface points to a floor's faces, and shape a floor to the surface. Execute sets up
' shared document state, runs the license check and hands control to main. main shows siteForm and
' dispatches on whichever command button has focus when the dialog closes. Each mode loops over
' pick prompts, and cancelling a pick jumps back to an outer prompt or to the dialog. Surface
' heights under a point come from finding the mesh triangle that contains it in plan, then
' intersecting a vertical line with that triangle's plane.
Option Compare Text
Imports System.Windows.Forms
Imports System.Windows.Forms.ComboBox
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

''' <summary>
''' Manual transaction mode means Revit opens no transaction for the command, so every edit below is
''' wrapped in transStart/transStop or a topography edit scope that this code opens itself.
''' </summary>
<Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class site
    Implements IExternalCommand
    ''' <summary>
    ''' Holds the active UI document. Execute overwrites it on every run.
    ''' </summary>
    Public Shared mdoc As Autodesk.Revit.UI.UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData


    ''' <summary>
    ''' Entry point Revit calls for the command. The local app shadows the shared field of the same
    ''' name, so the shared app is not assigned here.
    ''' </summary>
    Public Function Execute _
    (ByVal commandData As ExternalCommandData,
    ByRef message As String,
    ByVal elements As ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        Dim app As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        Utils.myDocInit(commandData)

        ' ### Check Timelicense ###
        timedLicenseCheck.regularCheckLicense()

        ' ### Start command here ###
        main()

        ' Runs once main returns, after the dialog is dismissed, no mode matches or the mesh mode
        ' exits, so transStop is called once more after whatever the chosen mode did.
        Utils.transStop(True, False, False)
    End Function
    ''' <summary>
    ''' Drapes one curve onto the topography. The curve is tessellated at spacing dist, each sample
    ''' is lifted to the surface height under it plus offset, and consecutive lifted points are
    ''' joined by model lines in the given style. Samples that fall outside every triangle in plan
    ''' are dropped, so the draped line simply joins the remaining neighbours across the gap.
    ''' </summary>
    Function curvetoTopo(ByVal top As Architecture.TopographySurface, c As Curve, dist As Double, plstyle As GraphicsStyle, offset As Double)

        ' Sample spacing and end handling come from myTesselateForSiteByDist. Passing Nothing
        ' starts a fresh list instead of appending to an existing one.
        Dim pointlist As List(Of XYZ) = c.myTesselateForSiteByDist(dist, Nothing)
        Dim topgeo = top.get_Geometry(New Options())
        Dim bIsPad = top.IsAssociatedWithBuildingPad
        Dim boundCt = top.GetBoundaryPoints.Count
        Dim trilist As New List(Of MeshTriangle)
        Dim pointplist As New List(Of XYZ)
        ' Flattens every triangle of every mesh in the surface geometry into one list, so the
        ' search below does not care which mesh a triangle came from.
        For Each geomObj As GeometryObject In topgeo
            Dim tMesh As Mesh = TryCast(geomObj, Mesh)
            If tMesh IsNot Nothing Then
                Dim vList As List(Of XYZ) = tMesh.Vertices
                For i As Integer = 0 To tMesh.NumTriangles - 1
                    trilist.Add(tMesh.Triangle(i))
                Next
            End If
        Next


        Dim edges As List(Of ModelLine)
        Dim zlist As New List(Of XYZ)
        ' Linear search per sample: each point is tested against triangles in list order, and the
        ' first triangle that contains it in plan supplies its height.
        For Each pnt In pointlist
            Dim found As Boolean = False

            For Each tri In trilist
                Dim pntarray(2) As XYZ
                Dim pnt2d(2) As XYZ
                For i = 0 To 2
                    pntarray(i) = New XYZ(tri.Vertex(i).X, tri.Vertex(i).Y, 0)
                    pnt2d(i) = tri.Vertex(i)
                Next
                ' Triangle and point are both projected to Z = 0, so containment is purely in
                ' plan. A point on a shared edge or vertex matches whichever triangle comes first.
                If InsidePolygonA(pntarray, New XYZ(pnt.X, pnt.Y, 0)) Then
                    ' Samples for which even a unit vertical line cannot be built are skipped
                    ' rather than aborting the whole curve.
                    Try
                        Dim zline = Line.CreateBound(pnt, pnt.Add(XYZ.BasisZ))
                    Catch ex As Exception
                        Continue For
                    End Try
                    ' Two edge vectors from vertex 2. Their cross product is the normal of the
                    ' triangle's plane, which together with vertex 0 defines that plane.
                    Dim v1 As XYZ = tri.Vertex(0) - tri.Vertex(2)
                    Dim v2 As XYZ = tri.Vertex(1) - tri.Vertex(2)
                    Dim abc = v1.CrossProduct(v2)
                    Dim pln = Plane.CreateByNormalAndOrigin(v1.CrossProduct(v2), tri.Vertex(0))
                    ' Intersects the plane given by normal abc through vertex 0 with the vertical
                    ' line through pnt and pnt + Z, giving the surface height at pnt's XY
                    ' position.
                    Dim zpt = intLineandplane(abc, tri.Vertex(0), pnt, pnt.Add(XYZ.BasisZ), XYZMath.myIntersectResult.NoIntersection, 0)
                    ' Example: a surface height of 12.0 with offset 0.5 stores a point at Z =
                    ' 12.5. An offset of 0 leaves the point on the surface.
                    If Not offset = 0 Then
                        zpt = New XYZ(zpt.X, zpt.Y, zpt.Z + offset)
                    End If
                    zlist.Add(zpt)
                    found = True
                    Exit For
                End If
            Next

        Next
        Dim count As Integer = 0
        ' One transaction covers every segment of this curve. Creating sketch planes and model
        ' curves needs an open transaction.
        transStart("Curve to Site", False)
        ' Joins neighbours only, so n lifted points give at most n - 1 lines. For example, 5
        ' points give segments 0-1, 1-2, 2-3 and 3-4.
        For i = 0 To zlist.Count - 2
            Dim j As Integer = i + 1
            Dim ln As Line = Nothing
            Try
                ' Line.CreateBound throws for points closer than Revit's short-curve tolerance, so
                ' coincident neighbours are skipped.
                ln = Line.CreateBound(zlist(i), zlist(j))
            Catch ex As Exception
                Continue For
            End Try

            If Not ln Is Nothing Then
                count += 1
                ' ln2 is the segment flattened to the start point's height. Its direction is the
                ' horizontal heading of the segment.
                Dim ln2 = Line.CreateBound(zlist(i), New XYZ(zlist(j).X, zlist(j).Y, zlist(i).Z))
                ' A plane with the horizontal heading and world Z as its axes is vertical and
                ' contains the sloped segment, which NewModelCurve requires of the sketch plane.
                Dim pl = Plane.CreateByOriginAndBasis(ln.GetEndPoint(0), ln2.Direction, XYZ.BasisZ)
                Dim skPlane = SketchPlane.Create(MYactiveDoc.doc, pl)

                ' A failure to create the curve or set its style is swallowed, so one bad segment
                ' does not stop the rest of the curve.
                Try
                    Dim ml = TryCast(MYactiveDoc.doc.Create.NewModelCurve(ln, skPlane), ModelLine)
                    If Not plstyle Is Nothing Then ml.LineStyle = plstyle
                Catch ex As Exception

                End Try

            End If

        Next

        transStop(True, False, False)

    End Function

    ''' <summary>
    ''' Draws the outer boundary of a mesh. An edge used by two triangles is interior, and an edge
    ''' used by only one is on the boundary. For example, two triangles that share one side produce
    ''' 6 edges, 5 of them distinct with 1 repeated, which leaves 4 boundary lines. Returns the
    ''' created model lines, or Nothing when m is Nothing.
    ''' </summary>
    Private Shared Function drawMeshEdges(m As Mesh, plStyle As Autodesk.Revit.DB.GraphicsStyle) As List(Of Autodesk.Revit.DB.ModelLine)
        Dim edges As List(Of Autodesk.Revit.DB.ModelLine)
        Dim edgelist As New List(Of Autodesk.Revit.DB.Line)
        Dim comparer As New lineEqualityComparer

        Dim repeatLines As New List(Of Autodesk.Revit.DB.Line)
        If Not m Is Nothing Then
            For i As Integer = 0 To m.NumTriangles - 1
                Dim ptCt As Integer = 2
                Dim tri = m.Triangle(i)
                Dim pntarray(2) As Autodesk.Revit.DB.XYZ
                pntarray(0) = tri.Vertex(0)
                pntarray(1) = tri.Vertex(1)
                pntarray(2) = tri.Vertex(2)
                ' j runs 0 to 2 and k wraps to 0 on the last step, giving edges 0-1, 1-2 and 2-0.
                For j As Integer = 0 To ptCt

                    Dim k = j + 1
                    If j.Equals(ptCt) Then k = 0
                    Dim triline = Autodesk.Revit.DB.Line.CreateBound(pntarray(j), pntarray(k))
                    ' Equality of edges is decided by lineEqualityComparer. The first occurrence
                    ' goes into edgelist and any later match is recorded once in repeatLines.
                    If (edgelist.Contains(triline, comparer)) Then
                        If Not repeatLines.myContainsLine(triline) Then
                            repeatLines.Add(triline)
                        End If
                    Else
                        edgelist.Add(triline)
                    End If
                Next

            Next
            'get edge lines
            Dim edgeLine As New List(Of Autodesk.Revit.DB.Line)
            ' Keeps only edges never seen twice, which are the boundary edges.
            For Each ln In edgelist
                If Not repeatLines.Contains(ln, comparer) Then
                    edgeLine.Add(ln)
                End If
            Next
            'create model curves
            Dim mlList As New List(Of ModelLine)
            For Each ln In edgeLine
                Dim pt1 As Autodesk.Revit.DB.XYZ = ln.GetEndPoint(0)
                Dim pt2 As Autodesk.Revit.DB.XYZ = ln.GetEndPoint(1)
                ' Uses the same vertical-plane construction as curvetoTopo. Here the heading comes
                ' from the line's direction with Z zeroed and then normalised.
                Dim pln = Autodesk.Revit.DB.Plane.CreateByOriginAndBasis(pt1, ln.Direction.myZeroZ.Normalize, XYZ.BasisZ)

                Dim ml As ModelLine
                Dim sp = SketchPlane.Create(MYactiveDoc.doc, pln)
                ' Lines that fail to become model curves, or to take the style, are left out of
                ' the returned list rather than stopping the loop.
                Try
                    ml = TryCast(MYactiveDoc.doc.Create.NewModelCurve(ln, sp), ModelLine)
                    If Not plStyle Is Nothing Then ml.LineStyle = plStyle
                    mlList.Add(ml)
                Catch ex As Exception
                End Try

            Next

            Return mlList
        End If
    End Function

    ''' <summary>
    ''' Shows the settings dialog and runs the chosen mode. Jumping to Sel0 restarts this outer loop
    ''' and shows the dialog again, so the form keeps its last values between modes.
    ''' </summary>
    Private Sub main()
        Dim dlogSite = New siteForm
        Dim topref As Reference
        Dim dist As Double
Sel0:
        Do
            ' Any result other than OK falls through to Exit Do and ends the command.
            If dlogSite.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Dim offset As Double = Utils.unitsProjtoNative(dlogSite.tbOffset.Text, Nothing)
                ' Values within 1e-8 of zero are snapped to exactly zero, because later code tests
                ' offset = 0 and offset <> 0 exactly.
                If nearlyequals(offset, 0, 0.00000001) Then offset = 0
                Dim tessdist As Double = Utils.unitsProjtoNative(dlogSite.tbMinDist.Text, Nothing)
                If nearlyequals(tessdist, 0, 0.00000001) Then tessdist = 0
                Dim flrTop = dlogSite.cbFlrTop.Checked
                ' A style name that cannot be resolved re-shows the dialog instead of drawing
                ' lines in an unknown style.
                Dim plstyle As GraphicsStyle = Utils.getLineStyle(dlogSite.comboLStyle.Text, Nothing, False)
                If plstyle Is Nothing Then
                    MsgBox("Unable to get line style " & dlogSite.comboLStyle.Text &
                         vbCrLf & "Choose another style and try again.")
                    Continue Do
                End If

                ' The mode is chosen by the name of the control that has focus when the dialog
                ' closes, presumably the button pressed. Under Option Compare Text this name match
                ' ignores case.
                Select Case dlogSite.ActiveControl.Name
                    Case dlogSite.cmdDropLine.Name
Sel1:
                        ' Repeats topography picks until the user cancels, which returns to the
                        ' dialog.
                        Do

                            topref = Nothing
                            Try
                                topref = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, New topoSelectionFilter, "Select topography for edge bounding")
                            Catch ex As Exception
                                GoTo Sel0

                            End Try
                            Dim top = CType(MYactiveDoc.doc.GetElement(topref.ElementId), Architecture.TopographySurface)
Sel2:
                            ' Repeats line picks against the same topography. Cancelling a line
                            ' pick exits only this inner loop, so the user is asked for a
                            ' topography again.
                            Do
                                Dim reflist As List(Of Reference)
                                Try
                                    reflist = MYactiveUIDoc.uidoc.Selection.PickObjects(ObjectType.Element, New modelLineSelectionFilter, "Select lines to project to topography")
                                Catch ex As Exception
                                    Exit Do
                                End Try
                                Dim ml As Curve
                                Dim linelist As List(Of ElementId) = New List(Of ElementId)
                                Dim skipprompt As Boolean = False
                                ' topref is reused as the loop variable here, so after this loop
                                ' it points at the last picked line rather than the topography.
                                For Each topref In reflist
                                    linelist.Add(topref.ElementId)
                                    ml = TryCast(MYactiveDoc.doc.GetElement(topref.ElementId), ModelCurve).GeometryCurve
                                    If Not skipprompt Then
                                        ' Guards against very dense tessellation. For example, a
                                        ' curve 50 units long with a point distance of 0.25 gives
                                        ' 200 lines, which exceeds 100 and triggers the prompt.
                                        ' The suggested spacing is length / 20, which is 2.5 here.
                                        If ml.ApproximateLength / tessdist > 100 Then

                                            If MsgBoxResult.Yes <> MsgBox("Your Point Distance results in " & CInt(ml.ApproximateLength / tessdist) & " lines" & vbCrLf &
                                                            "Do you want to continue with current Point Distance?" & vbCrLf & "Suggest using a value of " &
                                                            Utils.unitsNativetoProjDisplay(ml.ApproximateLength / 20, Nothing, 2), MsgBoxStyle.YesNo) Then

                                                ' Answering No writes the suggested spacing back
                                                ' into the form and re-shows the dialog. Lines not
                                                ' yet draped in this selection are dropped, and the
                                                ' delete step is skipped.
                                                dlogSite.tbMinDist.Text = Utils.unitsNativetoProjDisplay(ml.ApproximateLength / 20, Nothing, 2)
                                                dlogSite.setvars(True)
                                                skipprompt = True
                                                GoTo Sel0
                                            End If

                                        End If
                                    End If
                                    curvetoTopo(top, ml, tessdist, plstyle, offset)
                                Next
                                ' Deletes the picked source lines only after all of them have been
                                ' draped, in a separate transaction.
                                If dlogSite.cbDelLine.Checked Then
                                    transStart("Delete Drape Lines", False)
                                    MYactiveDoc.doc.Delete(linelist)
                                    transStop(True, False, False)
                                End If
                            Loop

                        Loop

                    ' Draws every distinct triangle edge of the picked surface once, then ends the
                    ' command. Cancelling the pick re-shows the dialog.
                    Case dlogSite.cmdMesh.Name
                        topref = Nothing
                        Try
                            topref = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, New topoSelectionFilter, "Select topography for edge bounding")
                        Catch ex As Exception
                            Continue Do
                        End Try
                        Dim top = CType(MYactiveDoc.doc.GetElement(topref.ElementId), Architecture.TopographySurface)
                        Dim topgeo = top.get_Geometry(New Options())
                        Dim bIsPad = top.IsAssociatedWithBuildingPad
                        Dim edgelist As New List(Of Line)
                        Dim comparer As New lineEqualityComparer
                        Dim skipped As Integer = 0
                        Dim passed As Integer = 0

                        transStart("Show Mesh", False)
                        For Each geomObj As GeometryObject In topgeo
                            Dim tMesh As Mesh = TryCast(geomObj, Mesh)
                            If Not tMesh Is Nothing Then
                                For i As Integer = 0 To tMesh.NumTriangles - 1
                                    Dim ptCt As Integer = 2
                                    Dim tri = tMesh.Triangle(i)
                                    Dim pntarray(2) As XYZ
                                    pntarray(0) = tri.Vertex(0)
                                    pntarray(1) = tri.Vertex(1)
                                    pntarray(2) = tri.Vertex(2)
                                    For j As Integer = 0 To ptCt

                                        Dim k = j + 1
                                        If j.Equals(ptCt) Then k = 0
                                        Dim triline = Line.CreateBound(pntarray(j), pntarray(k))
                                        ' Shared edges are found with lineEqualityComparer and
                                        ' counted as skipped, so an edge shared by two triangles
                                        ' produces one line.
                                        If (edgelist.Contains(triline, comparer)) Then
                                            skipped += 1

                                        Else
                                            edgelist.Add(triline)
                                            passed += 1
                                            ' Uses the same vertical sketch-plane construction as
                                            ' curvetoTopo, so each model line lies in a plane that
                                            ' contains it.
                                            Dim ln2 = Line.CreateBound(pntarray(j), New XYZ(pntarray(k).X, pntarray(k).Y, pntarray(j).Z))
                                            Dim pl = Plane.CreateByOriginAndBasis(triline.GetEndPoint(0), ln2.Direction, XYZ.BasisZ)
                                            Dim planeS = SketchPlane.Create(MYactiveDoc.doc, pl)
                                            Try
                                                Dim ml = TryCast(MYactiveDoc.doc.Create.NewModelCurve(triline, planeS), ModelLine)
                                                If Not plstyle Is Nothing Then ml.LineStyle = plstyle
                                            Catch ex As Exception

                                            End Try
                                        End If

                                    Next


                                Next
                            End If
                        Next
                        ' Diagnostic counts: skipped plus created equals three times the number of
                        ' triangles.
                        Debug.Print("Skipped: " & skipped & " - Created: " & passed)

                        transStop(True, False, False)
                        Exit Sub


                    ' Outlines the picked surface, repeating until a pick is cancelled. One
                    ' transaction covers each surface.
                    Case dlogSite.cmdBoundary.Name
Sel4:
                        Do
                            topref = Nothing
                            Try
                                topref = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, New topoSelectionFilter, "Select topography for edge bounding")
                            Catch ex As Exception
                                GoTo Sel0
                            End Try
                            Dim top = CType(MYactiveDoc.doc.GetElement(topref.ElementId), Architecture.TopographySurface)
                            Dim topgeo = top.get_Geometry(New Options())
                            Dim bIsPad = top.IsAssociatedWithBuildingPad
                            transStart("Outline Topography", False)
                            ' Not linked to a building pad: the outline comes from the
                            ' boundary-edge analysis in drawMeshEdges, applied to each mesh.
                            If Not bIsPad Then
                                Dim elemCount As Integer = 0
                                For Each geomObj As GeometryObject In topgeo
                                    Dim tMesh As Mesh = TryCast(geomObj, Mesh)
                                    If Not tMesh Is Nothing Then
                                        Dim ct = drawMeshEdges(tMesh, plstyle)
                                        elemCount += ct.Count
                                    End If
                                Next
                                MsgBox("Created " & elemCount & " model lines")
                            Else
                                ' Linked to a building pad: the outline instead joins mesh
                                ' vertices taken two apart, after lifting every vertex by the
                                ' offset when one is set.
                                Dim boundCt = top.GetBoundaryPoints.Count
                                Dim edgeedgeCnt As Integer = 0
                                For Each geomObj As GeometryObject In topgeo
                                    Dim tMesh As Mesh = TryCast(geomObj, Mesh)
                                    If tMesh IsNot Nothing Then
                                        boundCt = tMesh.Vertices.Count
                                        Dim vList As List(Of XYZ) = tMesh.Vertices
                                        If Not offset = 0 Then
                                            Dim vlist2 As New List(Of XYZ)
                                            For Each v1 In vList
                                                vlist2.Add(New XYZ(v1.X, v1.Y, v1.Z + offset))
                                            Next
                                            vList = vlist2
                                        End If

                                        For i As Integer = 1 To boundCt - 3 Step 2
                                            Dim j As Integer = i + 2
                                            Dim ln As Line = Nothing
                                            Try
                                                ln = Line.CreateBound(vList(i), vList(j))
                                            Catch ex As Exception
                                                Continue For
                                            End Try

                                            If Not ln Is Nothing Then
                                                Dim ln2 = Line.CreateBound(vList(i), New XYZ(vList(j).X, vList(j).Y, vList(i).Z))
                                                Dim pl = Plane.CreateByOriginAndBasis(ln.GetEndPoint(0), ln2.Direction, XYZ.BasisZ)
                                                Dim skPlane = SketchPlane.Create(MYactiveDoc.doc, pl)
                                                Try
                                                    Dim ml = TryCast(MYactiveDoc.doc.Create.NewModelCurve(ln, skPlane), ModelLine)
                                                    ' Counts each line as soon as NewModelCurve returns,
                                                    ' before the style is applied.
                                                    edgeedgeCnt += 1
                                                    If Not plstyle Is Nothing Then ml.LineStyle = plstyle
                                                Catch ex As Exception

                                                End Try

                                            End If

                                        Next

                                    End If

                                Next

                                MsgBox("Created " & edgeedgeCnt & " model lines")
                            End If
                            transStop(True, False, False)
                        Loop

                    ' Shapes a floor to the surface and then moves the surface to the floor.
                    ' Cancelling the floor pick goes back to the topography pick.
                    Case dlogSite.cmdFloorToSite.Name
Sel6:
                        Do
                            topref = Nothing
                            Try
                                topref = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, New topoSelectionFilter, "Select topography for edge bounding")
                            Catch ex As Exception
                                GoTo Sel0
                            End Try
                            Dim top = CType(MYactiveDoc.doc.GetElement(topref.ElementId), Architecture.TopographySurface)
Sel7:
                            Do
                                Try
                                    topref = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, New floorSelectionFilter, "Select floor for site adjustment")
                                Catch ex As Exception
                                    GoTo Sel6
                                End Try

                                Dim flr = CType(MYactiveDoc.doc.GetElement(topref.ElementId), Floor)
                                ' floorToSite gets a fixed point distance of 10000 rather than the
                                ' dialog value, so its tessellation of the floor edges is coarse.
                                ' siteToFloor then uses the dialog spacing.
                                floorToSite(top, flr, 10000, offset, flrTop, False)
                                siteToFloor(top, flr, tessdist, offset, flrTop)
                            Loop

                        Loop

                    ' Moves surface points to the picked floor only. The floor itself is left
                    ' unchanged.
                    Case dlogSite.cmdSitetoFloor.Name
Sel3:
                        Do
                            topref = Nothing
                            Try
                                topref = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, New topoSelectionFilter, "Select topography for edge bounding")
                            Catch ex As Exception
                                GoTo Sel0
                            End Try
                            Dim top = CType(MYactiveDoc.doc.GetElement(topref.ElementId), Architecture.TopographySurface)
Sel5:
                            Do
                                Try
                                    topref = MYactiveUIDoc.uidoc.Selection.PickObject(ObjectType.Element, New floorSelectionFilter, "Select floor for site adjustment")
                                Catch ex As Exception
                                    GoTo Sel3
                                End Try

                                Dim FLR = CType(MYactiveDoc.doc.GetElement(topref.ElementId), Floor)
                                siteToFloor(top, FLR, tessdist, offset, flrTop)
                            Loop

                        Loop


                End Select
            End If
            ' Reached when the dialog is not OK or no mode name matched. The picking modes leave
            ' their loops only through GoTo Sel0.
            Exit Do
        Loop

    End Sub

    ''' <summary>
    ''' Moves topography points to a floor. The floor's non-vertical faces are reduced to the lower
    ''' face of each matching top/bottom pair. Points sampled along those faces' edges are added to
    ''' the surface, and existing surface points lying under those faces are moved onto them.
    ''' Heights are lowered by offset and raised by the floor thickness when useTop is set. All
    ''' edits happen inside a TopographyEditScope, which is cancelled if anything throws.
    ''' </summary>
    Private Function siteToFloor(top As Autodesk.Revit.DB.Architecture.TopographySurface, flr As Autodesk.Revit.DB.Floor, tessdist As Double, offset As Double, useTop As Boolean)
        ' offset is bottom adjust

        Dim pointlist As List(Of XYZ) = top.GetPoints
        ' Stays 0 unless useTop is set. In that case the target is the floor's top rather than its
        ' bottom face, so heights are raised by the floor thickness.
        Dim topofloor As Double = 0
        If useTop Then
            topofloor = flr.get_Parameter(BuiltInParameter.FLOOR_ATTR_THICKNESS_PARAM).AsDouble
        End If
        ' AddPoints and ChangePointElevation need an active edit scope on this surface. The scope
        ' is started before the transaction and committed after it closes.
        Dim tes As Architecture.TopographyEditScope = New Architecture.TopographyEditScope(MYactiveDoc.doc, "SiteToFLoor")
        tes.Start(top.Id)
        Try
        transStart("Site to Floor", False)
        Dim flrgeo = flr.get_Geometry(New Options())
        Dim edgePtList As New List(Of XYZ)
        Dim topList As New List(Of siteFaceClass)
        For Each geomObj As GeometryObject In flrgeo
            Dim flrSolid As Solid
            ' finding solid
            flrSolid = TryCast(geomObj, Solid)
            If Not flrSolid Is Nothing Then
                ' iterating through solid faces
                For iFace As Integer = 0 To flrSolid.Faces.Size - 1
                    Dim currentFace = flrSolid.Faces(iFace)
                    Dim planarFace = TryCast(currentFace, PlanarFace)
                    'Do not include vertical planar face
                    If Not planarFace Is Nothing Then
                        ' Vertical planar faces (normal Z within 0.001 of 0) are skipped, because
                        ' a vertical ray cannot give a single height from them.
                        If nearlyequals(planarFace.FaceNormal.Z, 0, 0.001) Then
                            Continue For
                        End If
                    End If
                    'skip cylindrical faces with vertical axis
                    Dim cyFace As CylindricalFace = TryCast(currentFace, CylindricalFace)
                    If Not cyFace Is Nothing Then
                        ' Cylindrical faces whose axis is vertical are skipped for the same
                        ' reason: they are vertical walls of curved edges.
                        If nearlyequals(cyFace.Axis, XYZ.BasisZ, 0.001, False, True, -1) Then Continue For
                    End If
                    Dim ptlist As New List(Of XYZ)

                    ' Points from every edge loop of the face, outer and inner, are appended to
                    ' one list at the dialog's spacing.
                    For Each csObj As CurveLoop In currentFace.GetEdgesAsCurveLoops()
                        ptlist = csObj.myTesselateForSiteByDist(tessdist, ptlist)
                    Next
                    Dim flrFace As New siteFaceClass
                    flrFace.Face = currentFace
                    flrFace.Area = currentFace.Area
                    flrFace.Points = ptlist
                    Dim currList = New List(Of siteFaceClass)
                    Dim bIsBelow = False
                    Dim bIsFlr = False
                    ' A new face matches an existing entry when their areas agree within 0.001 and
                    ' its centroid projects vertically onto that entry. Of a matching pair, only
                    ' the face with the lower MinZ is kept. Non-matching entries are carried over
                    ' unchanged.
                    For Each fs In topList
                        If nearlyequals(fs.Area, flrFace.Area, 0.001) And isPointInsideFace(fs.Face, flrFace.Centroid) IsNot Nothing Then
                            bIsFlr = True
                            If flrFace.MinZ < fs.MinZ Then
                                currList.Add(New siteFaceClass With {.Face = currentFace, .Area = currentFace.Area, .Points = ptlist})
                                bIsBelow = True
                            Else
                                currList.Add(New siteFaceClass With {.Face = fs.Face, .Area = fs.Area, .Points = fs.Points})
                            End If
                        Else
                            currList.Add(New siteFaceClass With {.Face = fs.Face, .Area = fs.Area, .Points = fs.Points})
                        End If

                    Next
                    ' if bIsBelow Then boolean indicates individual floor faces
                    ' if only 1 face exists and not bIsbelow then face is top face and gets added
                    ' if bisflr is false and no faces on that level yet sets face to top
                    If bIsBelow = False And bIsFlr = True Then
                        Continue For
                    End If

                    ' No match was found: the face is appended as a new distinct face.
                    If bIsBelow = False And bIsFlr = False Then
                        currList.Add(New siteFaceClass With {.Face = currentFace, .Area = currentFace.Area, .Points = ptlist})
                    End If
                    topList = currList


                Next

                ' The point list is rebuilt from scratch for each solid, from every face kept so
                ' far.
                edgePtList.Clear()
                For Each sites As siteFaceClass In topList
                    For Each pt As XYZ In sites.Points
                        ' Points sharing XY within 0.0001 are kept once, because a surface holds
                        ' one height per plan position.
                        If Not edgePtList.myContainsXYPt(pt, 0.0001) Is Nothing Then Continue For
                        ' Example: a face point at Z = 10 with offset 0.5 and a thickness of 1
                        ' under useTop becomes 10 - 0.5 + 1 = 10.5.
                        If offset <> 0 OrElse useTop = True Then
                            edgePtList.Add(New XYZ(pt.X, pt.Y, pt.Z - offset + topofloor))
                        Else
                            edgePtList.Add(pt)
                        End If
                    Next
                Next

                ' Adds the floor-edge points as new surface points.
                top.AddPoints(edgePtList)

                For Each pt In edgePtList
                    Try
                        ' Where an original surface point already sits at the same XY (within
                        ' 0.001) at another height, it is moved to the new height. Per-point
                        ' failures are logged and skipped.
                        Dim oldpt As XYZ = pointlist.myContainsXYPt(pt, 0.001)
                        If Not oldpt Is Nothing AndAlso Not nearlyequals(oldpt.Z, pt.Z, 0.001) Then
                            top.ChangePointElevation(oldpt, pt.Z)

                        End If
                    Catch ex As Exception
                        Debug.Print(ex.Message)
                    End Try
                Next

            End If
        Next

        ' Moves every original surface point that lies under a kept face: a vertical line from Z
        ' -10000 to 10000 through the point is intersected with the faces, and the first face hit
        ' supplies the height.
        For Each v As XYZ In pointlist
            Dim iPt As XYZ = Nothing
            Dim IntersectResults As IntersectionResultArray
                For Each curFace In topList

                    If curFace.Face.Intersect(Line.CreateBound(New XYZ(v.X, v.Y, -10000), New XYZ(v.X, v.Y, 10000)), IntersectResults) <> SetComparisonResult.Disjoint Then
                        iPt = IntersectResults(0).XYZPoint

                        Exit For
                    End If
                Next


            ' Points outside every kept face in plan keep their height.
            If iPt Is Nothing Then
                Continue For
            End If
            If offset <> 0 OrElse useTop = True Then
                iPt = New XYZ(v.X, v.Y, iPt.Z - offset + topofloor)
            End If

            If Not nearlyequals(v.Z, iPt.Z, 0.00000001) Then
                Try
                    top.ChangePointElevation(v, iPt.Z)
                Catch ex As Exception

                End Try
            End If

        Next

        ' The inner transaction must be closed before the edit scope can commit. The swallower
        ' passed to Commit handles warnings raised during commit.
        transStop(True, False, False)
        tes.Commit(New RoomWarningSwallower())
        Catch
            ' Closing the inner transaction lets the edit scope be cancelled, which discards its changes.
            transStop(True, False, False)
            If tes.IsActive Then tes.Cancel()
            Throw
        Finally
            tes.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Projects p vertically onto face f using a line from Z -10000 to 10000 through p's XY. It
    ''' returns the first intersection point when the line meets the face, and Nothing otherwise.
    ''' Faces lying outside that Z range are never hit.
    ''' </summary>
    Public Shared Function isPointInsideFace(f As Face, p As XYZ) As XYZ
        Dim Results As IntersectionResultArray
        If f.Intersect(Line.CreateBound(New XYZ(p.X, p.Y, -10000), New XYZ(p.X, p.Y, 10000)), Results) <> SetComparisonResult.Disjoint Then
            Return Results(0).XYZPoint
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Shapes a floor to the topography. Points sampled along all floor face edges, plus the
    ''' surface vertices when usemesh is set, are lifted to the surface height under them. Each
    ''' lifted point either moves the slab shape vertex matching it or is drawn as a new shape
    ''' point. The value of topofloor is the reverse of siteToFloor's: the floor thickness is added
    ''' when useTop is off.
    ''' </summary>
    Private Function floorToSite(top As Autodesk.Revit.DB.Architecture.TopographySurface, flr As Autodesk.Revit.DB.Floor, tessdist As Double, offset As Double, useTop As Boolean, Optional usemesh As Boolean = False)
        ' usemesh is true the use the existing site points to tesselate - results in faster list
        ' offset is bottom adjust
        Dim topofloor As Double = 0
        ' With useTop off, the thickness is added so that the surface height is compared with the
        ' floor's bottom.
        If Not useTop Then
            topofloor = flr.get_Parameter(BuiltInParameter.FLOOR_ATTR_THICKNESS_PARAM).AsDouble
        End If

        transStart("Site to Floor", False)
        Dim flrgeo = flr.get_Geometry(New Options())
        Dim ptlist As New List(Of XYZ)

        For Each geomObj As GeometryObject In flrgeo
            Dim flrSolid As Solid = TryCast(geomObj, Solid)
            ' Every solid face contributes its edge loops, vertical faces included. The resulting
            ' points may repeat along shared edges.
            For Each curFace As Face In flrSolid.Faces
                For Each csObj As CurveLoop In curFace.GetEdgesAsCurveLoops
                    ptlist = csObj.myTesselateForSiteByDist(tessdist, ptlist)
                Next
            Next
        Next


        Dim topgeo = top.get_Geometry(New Options())

        Dim bIsPad = top.IsAssociatedWithBuildingPad
        transStart("Outline Topography", False)
        Dim boundCt = top.GetBoundaryPoints.Count

        Dim trilist As New List(Of MeshTriangle)
        Dim pointlist As New List(Of XYZ)
        For Each geomObj As GeometryObject In topgeo
            Dim tMesh As Mesh = TryCast(geomObj, Mesh)
            If tMesh IsNot Nothing Then
                ' Keeps the vertices of the last mesh found, which are used only when usemesh is
                ' set.
                pointlist = tMesh.Vertices
                For i As Integer = 0 To tMesh.NumTriangles - 1
                    trilist.Add(tMesh.Triangle(i))
                Next
            End If
        Next


        Dim zlist As New List(Of XYZ)
        ' Appending the surface vertices adds shape points at every surface vertex inside the
        ' floor, not just along its edges.
        If usemesh Then
            ptlist = ptlist.Concat(pointlist.AsEnumerable).ToList
        End If
        For Each pnt In ptlist
            Dim found As Boolean = False
            For Each tri In trilist
                Dim pntarray(2) As XYZ
                Dim pnt2d(2) As XYZ
                For i = 0 To 2
                    pntarray(i) = New XYZ(tri.Vertex(i).X, tri.Vertex(i).Y, 0)
                    pnt2d(i) = tri.Vertex(i)
                Next
                ' Same first-containing-triangle search as curvetoTopo. Points outside every
                ' triangle get no height and are ignored.
                If InsidePolygonA(pntarray, New XYZ(pnt.X, pnt.Y, 0)) Then

                    Dim zline = Line.CreateBound(pnt, pnt.Add(XYZ.BasisZ))
                    Dim v1 As XYZ = tri.Vertex(0) - tri.Vertex(2)
                    Dim v2 As XYZ = tri.Vertex(1) - tri.Vertex(2)
                    Dim abc = v1.CrossProduct(v2)
                    Dim pln = Plane.CreateByNormalAndOrigin(v1.CrossProduct(v2), tri.Vertex(0))

                    Dim zpt = intLineandplane(abc, tri.Vertex(0), pnt, pnt.Add(XYZ.BasisZ), XYZMath.myIntersectResult.NoIntersection, 0)
                    ' Example: a surface height of 20 with offset 0 and useTop off, for a floor 1
                    ' thick, gives a target of 21.
                    If Not offset = 0 OrElse useTop = False Then
                        zpt = New XYZ(zpt.X, zpt.Y, zpt.Z + offset + topofloor)
                    End If
                    zlist.Add(zpt)
                    found = True
                    Exit For
                End If
            Next

        Next


        Dim shapeEditor As Autodesk.Revit.DB.SlabShapeEditor
        shapeEditor = flr.SlabShapeEditor
        Dim slabShapeVertices As Autodesk.Revit.DB.SlabShapeVertexArray
        slabShapeVertices = shapeEditor.SlabShapeVertices

        For Each pt In zlist
            For Each vrtx As SlabShapeVertex In slabShapeVertices
                ' A target point is matched to an existing shape vertex by nearlyequals with a
                ' 0.01 tolerance. Only the first matching vertex is changed, and the jump to
                ' NextPt skips drawing a new point.
                If nearlyequals(vrtx.Position, pt, 0.01, True, False, -1) Then
                    ' Corner and edge vertices first get an offset measured from the floor's
                    ' height above its level. If the vertex still misses the target by more than
                    ' 0.0001, the remaining difference from its current Z is applied.
                    If vrtx.VertexType = SlabShapeVertexType.Corner Or vrtx.VertexType = SlabShapeVertexType.Edge Then
                        shapeEditor.ModifySubElement(vrtx, pt.Z - flr.get_Parameter(BuiltInParameter.FLOOR_HEIGHTABOVELEVEL_PARAM).AsDouble)
                        If Not nearlyequals(vrtx.Position.Z, pt.Z, 0.0001) Then
                            shapeEditor.ModifySubElement(vrtx, pt.Z - vrtx.Position.Z)
                        End If
                        Debug.Print("EdgeCorner: " & vrtx.Position.Z)
                    Else
                        ' Interior vertices are moved by the difference between the target and
                        ' their current Z, with the same follow-up correction.
                        shapeEditor.ModifySubElement(vrtx, pt.Z - vrtx.Position.Z)
                        If Not nearlyequals(vrtx.Position.Z, pt.Z, 0.0001) Then
                            shapeEditor.ModifySubElement(vrtx, pt.Z - vrtx.Position.Z)
                        End If
                        Debug.Print("Interior: " & vrtx.Position.Z)
                    End If
                    GoTo NextPt
                End If
            Next
            Debug.Print("Added point:" & pt.Z)
            ' No existing vertex matched, so a new shape point is drawn at the target.
            shapeEditor.DrawPoint(pt)
NextPt:
        Next


        transStop(True, False, False)

    End Function

    ''' <summary>
    ''' Point-in-polygon test in plan, using a crossing count along a ray toward +X. Hits on a
    ''' vertex, on a horizontal edge or on a vertical edge return true early. Example: for the
    ''' triangle (0,0), (4,0), (0,4) and p = (1,1), only the sloped edge is crossed, at x = 3, so
    ''' the count is 1 and the result is true.
    ''' </summary>
    Private Function InsidePolygonA(polygon() As XYZ, p As XYZ) As Boolean
        'Returns true if the point p is inside the polygon
        'Also returns true if the point p lies on the polygon's edge or vertices
        Dim counter As Integer = 0
        Dim xinters As Double
        Dim eps As Double = 0.000001
        Dim p1, p2 As XYZ
        Dim newPgon(polygon.GetUpperBound(0)) As XYZ

        For i = 0 To polygon.GetUpperBound(0)
            ' A vertex hit, checked by nearlyequals within 0.001, returns true before any edge is
            ' examined.
            If nearlyequals(p, polygon(i), 0.001, True, False, -1) Then
                Return True
            End If
            newPgon(i) = New XYZ(polygon(i).X, polygon(i).Y, 0)
        Next

        p1 = newPgon(0)
        Dim N As Integer = newPgon.Count
        Dim xmax, xmin, ymax, ymin As Double

        ' i runs 1 to N, and i Mod N wraps the last step back to vertex 0, which closes the
        ' polygon.
        For i = 1 To N
            p2 = newPgon(i Mod N)
            xmax = Math.Max(p1.X, p2.X)
            xmin = Math.Min(p1.X, p2.X)
            ymax = Math.Max(p1.Y, p2.Y)
            ymin = Math.Min(p1.Y, p2.Y)

            ' If you have overlying lines
            If nearlyequals(p1.Y, p2.Y, eps) AndAlso nearlyequals(p.Y, p1.Y, eps) Then
                ' p lies on the Y of a horizontal edge and within its X span, or within eps of
                ' either end.
                If p.X <= xmax And p.X >= xmin OrElse nearlyequals(p.X, xmax, eps) OrElse nearlyequals(p.X, xmin, eps) Then
                    Return True
                End If

            End If

            ' p lies on the X of a vertical edge and within its Y span.
            If nearlyequals(p1.X, p2.X, eps) AndAlso nearlyequals(p.X, p1.X, eps) Then
                If p.Y <= ymax And p.Y >= ymin OrElse nearlyequals(p.Y, ymax, eps) OrElse nearlyequals(p.Y, ymin, eps) Then
                    Return True
                End If
            End If

            ' Counts an edge only when p's Y is within the edge's Y span (ends included, with eps)
            ' and p is not to the right of the edge.
            If p.Y > Math.Min(p1.Y, p2.Y) OrElse nearlyequals(p.Y, Math.Min(p1.Y, p2.Y), eps) Then
                If p.Y < Math.Max(p1.Y, p2.Y) OrElse nearlyequals(p.Y, Math.Max(p1.Y, p2.Y), eps) Then
                    If p.X < Math.Max(p1.X, p2.X) OrElse nearlyequals(p.X, Math.Max(p1.X, p2.X), eps) Then
                        If Not nearlyequals(p1.Y, p2.Y, eps) Then
                            ' X where the horizontal line through p crosses the edge. For the edge
                            ' (4,0)-(0,4) and p.Y = 1: (1 - 0) * (0 - 4) / (4 - 0) + 4 = 3.
                            xinters = (p.Y - p1.Y) * (p2.X - p1.X) / (p2.Y - p1.Y) + p1.X
                            If p.X < xinters OrElse nearlyequals(p1.X, p2.X, eps) OrElse nearlyequals(p.X, xinters, eps) Then
                                counter += 1
                            End If

                        Else
                            If p.X < Math.Max(p1.X, p2.X) And p.X > Math.Min(p1.X, p2.X) OrElse nearlyequals(p.X, Math.Max(p1.X, p2.X), eps) OrElse nearlyequals(p.X, Math.Max(p1.X, p2.X), eps) Then
                                Return True
                            End If


                        End If
                    End If
                End If
            End If
            p1 = p2

        Next

        ' An even number of crossings means outside, and an odd number means inside.
        If counter Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If


    End Function
    ''' <summary>
    ''' Euclidean length of p treated as a vector.
    ''' </summary>
    Private Function Modulus(p As XYZ) As Double
        Return Math.Sqrt(p.X * p.X + p.Y * p.Y + p.Z * p.Z)
    End Function

    ''' <summary>
    ''' Adds up the angles subtended at q by each consecutive vertex pair, closing back to p(0).
    ''' Example: q at the centre of a square gives four right angles that sum to 2π, so the result
    ''' is true.
    ''' </summary>
    Private Function OnPolybyCalcAngleSum(q As XYZ, p() As XYZ) As Boolean
        'Returns TRUE  if q is on the boundary of polygon p
        'Returns FALSE  if q is outside the polygon boundary
        'If q is in polygon p and not on the boundary, the result is not determined
        '*p is a list of n vertices and p[n-1]==p[0]
        'Return 1 if p is on the boundary of polygon p
        'Return 0 if p is out of polygon p
        '*It may be incorrect if p is in polygon and not on boundary
        Dim n_i, n_j As Double
        Dim cosine As Double, sum_angle As Double = 0
        Dim tiny As Double = 0.0000001
        Dim mpi As Double = 2 * Math.PI
        Dim D1, D2 As XYZ
        Dim q1 As XYZ

        Dim qpCt As Integer = p.Count
        For q1_i = 0 To qpCt - 1
            D1 = New XYZ(p(q1_i).X - q.X, p(q1_i).Y - q.Y, p(q1_i).Z - q.Z)
            D2 = New XYZ(p((q1_i + 1) Mod qpCt).X - q.X, p((q1_i + 1) Mod qpCt).Y - q.Y, p((q1_i + 1) Mod qpCt).Z - q.Z) 'between current point and next

            n_i = Modulus(D1)
            n_j = Modulus(D2)
            ' q within about 1e-7 of a vertex makes a length product near zero, which would break
            ' the cosine. The function returns true here, because mpi is never 0.
            If n_i * n_j <= tiny Then
                Return Not mpi = 0 'Return boolean value indicating pont is on polygon
            End If
            cosine = (D1.X * D2.X + D1.Y * D2.Y + D1.Z * D2.Z) / (n_i * n_j)
            sum_angle += Math.Acos(cosine)
        Next

        ' The sum must match 2π within 1e-8 for the result to be true.
        If nearlyequals(sum_angle, mpi, 0.00000001) Then Return True Else Return False

    End Function
End Class
