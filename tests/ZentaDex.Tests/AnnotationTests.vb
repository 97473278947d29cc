''' <summary>
''' The annotation, dimension, text and datum commands, run as their ribbon buttons run them.
''' </summary>
Public Class AnnotationTests

    ' A floor plan (view 20, 1:100) of level 2 with five walls 10 high of a 200 mm type: 5 (0,0)-(40,0), 6 (40,0)-(40,20),
    ' 7 (40,20)-(0,20), 8 (0,20)-(0,0) and 9 (20,0)-(20,20); and what a test adds.
    Private Shared Function model(ParamArray lines() As String) As String
        ' Wall ids run 5 to 9 from the index. Each line is tab-separated key=value fields, the
        ' location a line from start to end point; wall 9 splits the 40 × 20 rectangle into two 20
        ' × 20 bays, which the room and dimension tests rely on.
        Dim walls = {"0 0 0 40 0 0", "40 0 0 40 20 0", "40 20 0 0 20 0", "0 20 0 0 0 0", "20 0 0 20 20 0"}.Select(
            Function(c, i) "Wall	id=" & (i + 5) & "	name=Generic - 200mm	cat=OST_Walls	type=4	level=2	loc=C Line " & c & "	x.height:d=10")
        ' View 20 is the active floor plan, its crop box from (-10,-10) to (50,30) around every
        ' wall; the wall type's width, 0.656 ft, is 200 mm at 304.8 mm per foot.
        Return String.Join(vbLf, {"Document	title=annotation	activeview=20",
                                  "Level	id=2	name=Level 1	cat=OST_Levels	x.elevation:d=0",
                                  "Level	id=3	name=Level 2	cat=OST_Levels	x.elevation:d=10",
                                  "WallType	id=4	name=Generic - 200mm	cat=OST_Walls	p.WALL_ATTR_WIDTH_PARAM@Width:d=0.65616797900262469",
                                  "ViewFamilyType	id=17	name=Floor Plan	x.viewfamily:s=FloorPlan",
                                  "ViewFamilyType	id=18	name=3D View	x.viewfamily:s=ThreeDimensional",
                                  "Phase	id=1	name=New Construction",
                                  "ViewPlan	id=20	name=Level 1	cat=OST_Views	type=17	level=2	x.viewtype:s=FloorPlan	x.crop.min:x=-10 -10 -10	x.crop.max:x=50 30 10	x.viewrange:s=o.CutPlane=d4	p.VIEW_SCALE:i=100	p.VIEW_PHASE@Phase:e=1",
                                  "Element	id=24	name=Project Information	cat=OST_ProjectInformation"}.Concat(walls).Concat(lines))
    End Function

    ' Presses a form's OK button, as a user who has read it does.
    Private Shared Sub ok(f As Form)
        PluginSession.Ctl(Of Button)(f, "cmdOK").PerformClick()
    End Sub

    ' Clicks a button of a form (on its tab, when it is on one): the button takes the focus, as under the mouse, which
    ' is how the commands tell which of several OK buttons closed their dialog.
    Private Shared Sub press(f As Form, button As String)
        Dim b = PluginSession.Ctl(Of Button)(f, button)
        Dim page = TryCast(b.Parent, TabPage)
        ' A button on an unselected tab is reached by selecting its tab first, as a user would.
        If page IsNot Nothing Then DirectCast(page.Parent, TabControl).SelectedTab = page
        f.ActiveControl = b
        b.PerformClick()
    End Sub

    ' Selects every row of a list form and presses its OK button.
    Private Shared Sub all(f As Form)
        ' With every row selected, the command goes on with all the rows its list offers.
        PluginSession.Ctl(Of DataGridView)(f, "DataGridView").SelectAll()
        ok(f)
    End Sub

    ' The rows of a list form, each as its cells joined by "|".
    Private Shared Function rows(f As Form) As List(Of String)
        ' The grid's placeholder row for new entries is skipped; an empty cell joins as an empty
        ' string.
        Return PluginSession.Ctl(Of DataGridView)(f, "DataGridView").Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))).ToList()
    End Function

    ' Ticks the check boxes and radio buttons named, and clears those named with a leading "-".
    Private Shared Sub check(f As Form, ParamArray boxes() As String)
        For Each b In boxes
            ' A leading "-" means clear; TrimStart removes it from the control's name.
            Dim tick = Not b.StartsWith("-")
            Dim c = PluginSession.Ctl(Of Control)(f, b.TrimStart("-"c))
            ' Anything that is not a CheckBox is cast to RadioButton, so a name of any other kind
            ' of control throws here.
            If TypeOf c Is CheckBox Then DirectCast(c, CheckBox).Checked = tick Else DirectCast(c, RadioButton).Checked = tick
        Next
    End Sub

    ' Runs a command as its button does; it must end as Succeeded. Returns what the host printed (message boxes too).
    Private Shared Function run(command As String) As String
        Dim output = PluginSession.Run("ZentaDex." & command)
        ' The whole output is the assert's message, so a failed run shows everything the host
        ' printed.
        Assert.True(output.Contains("ZentaDex." & command & ": Succeeded"), output)
        Return output
    End Function

    Private Shared Function num(e As Element, name As String) As Double
        ' Reads a double parameter by name; a parameter the element lacks makes this throw.
        Return e.LookupParameter(name).AsDouble()
    End Function

    <Fact>
    Public Sub DdaWritesTheApproachSpacesOfEachDoorWithAClearWidth()
        ' A 900 clear width in a 200 mm wall, with only the exterior hinge and interior latch
        ' flags set and every approach value starting at 0.
        Dim doc = PluginSession.Open(model(
            "Family	id=30	name=Door-Hinged	x.familycategory:e=-2000023",
            "FamilySymbol	id=31	name=900	cat=OST_Doors	host=30",
            "FamilyInstance	id=32	name=900	cat=OST_Doors	type=31	level=2	host=5	loc=P 10 0 0 0	p.ALL_MODEL_MARK@Mark:s=D1	p:ClearWidth:d=900	p:WallThickness:d=200	p:DDA_ExtHinge:i=1	p:DDA_ExtLatch:i=0	p:DDA_ExtFront:i=0	p:DDA_IntHinge:i=0	p:DDA_IntLatch:i=1	p:DDA_IntFront:i=0	p:DDA_WL:d=0	p:DDA_WH:d=0	p:DDA_LExt:d=0	p:DDA_WLint:d=0	p:DDA_WHint:d=0	p:DDA_Lint:d=0	p.DOOR_WIDTH@Width:d=3"))
        ' The command ends by listing what it wrote; the list is confirmed as shown.
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        run("dda")
        Dim door = doc.GetElement(New ElementId(32))
        ' Read back in the order named: the three exterior values, then the three interior ones.
        Assert.Equal({340.0, 510, 1185, 900, 110, 1670}, {"DDA_WL", "DDA_WH", "DDA_LExt", "DDA_WLint", "DDA_WHint", "DDA_Lint"}.Select(Function(p) num(door, p)))
    End Sub

    <Fact>
    Public Sub RefPlaneCleanupDeletesUnnamedPlanesThatHostNothing()
        Dim doc = PluginSession.Open(model(
            "ReferencePlane	id=30	name=Reference Plane	cat=OST_CLines	loc=C Line 5 -5 0 5 25 0",
            "ReferencePlane	id=31	name=Centre	cat=OST_CLines	loc=C Line 15 -5 0 15 25 0",
            "ReferencePlane	id=32	name=	cat=OST_CLines	loc=C Line 25 -5 0 25 25 0",
            "FamilyInstance	id=33	name=Marker	cat=OST_GenericModel	host=32	loc=P 25 5 0 0"))
        ' The command asks nothing; the model's planes decide the result.
        run("refPlaneCleanup")
        Assert.Null(doc.GetElement(New ElementId(30)))
        Assert.NotNull(doc.GetElement(New ElementId(31)))
        Assert.NotNull(doc.GetElement(New ElementId(32)))
    End Sub

    <Fact>
    Public Sub BatchTextReplacesTextInTypeNames()
        Dim doc = PluginSession.Open(model())
        ' Only type names change: element names, parameters and case-insensitive matching are all
        ' switched off.
        PluginSession.WhenShown("batchTextForm", Sub(f)
                                                    PluginSession.Ctl(Of TextBox)(f, "tbFrom").Text = "Generic"
                                                    PluginSession.Ctl(Of TextBox)(f, "tbTo").Text = "Basic"
                                                    check(f, "cbTypes", "-cbElem", "-cbPars", "-cbIgnoreCase")
                                                    ok(f)
                                                End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        run("batchText")
        Assert.Equal("Basic - 200mm", doc.GetElement(New ElementId(4)).Name)
        ' Wall 5 is an instance of type 4 and keeps its own name; only the type is renamed.
        Assert.Equal("Generic - 200mm", doc.GetElement(New ElementId(5)).Name)
    End Sub

    <Fact>
    Public Sub TextCaseChangesTheCaseOfRoomNamesPickedFromThePreview()
        ' One room name capitalised, one lower-case, so upper case changes both.
        Dim doc = PluginSession.Open(model(
            "Architecture.Room	id=14	name=	cat=OST_Rooms	level=2	loc=P 10 10 0 0	p.ROOM_NUMBER@Number:s=101	p.ROOM_NAME@Name:s=Office",
            "Architecture.Room	id=15	name=	cat=OST_Rooms	level=2	loc=P 30 10 0 0	p.ROOM_NUMBER@Number:s=102	p.ROOM_NAME@Name:s=meeting room"))
        PluginSession.WhenShown("TextForm", Sub(f)
                                               ' Upper case for room names alone; every other
                                               ' source and option on the form is cleared.
                                               check(f, "rbCaseUpper", "cbRooms", "-cbNotes", "-cbViews", "-cbMaterials", "-cbFamilyNames", "-cbPars", "-cbPrefix",
                                                     "-cbSelectViews", "-cbStartUpper", "-cbReplace", "-cbAddMatCode", "-cbMatName", "-cbScale", "-cbViewType")
                                               press(f, "OK")
                                           End Sub)
        ' The command shows a preview list first, where every row is picked, then a results list;
        ' the handlers are registered in that order.
        PluginSession.WhenShown("dataViewGridForm", AddressOf all)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        run("Text")
        Assert.Equal({"OFFICE", "MEETING ROOM"}, {14, 15}.Select(Function(i) doc.GetElement(New ElementId(i)).Name))
    End Sub

    ''' <summary>
    ''' A dimension type whose text size, 0.0082 ft, is 2.5 mm; the text-fit test sets this text
    ''' against short segments.
    ''' </summary>
    Private Const dimType As String = "DimensionType	id=40	name=Linear - 2.5mm Arial	p.DIM_TEXT_HORIZONTAL_MODE:d=0	p.TEXT_FONT:s=Arial	p.TEXT_SIZE:d=0.0082020997375328	p.TEXT_STYLE_BOLD:i=0	p.TEXT_STYLE_ITALIC:i=0	p.TEXT_STYLE_UNDERLINE:i=0	p.TEXT_WIDTH_SCALE:d=1"

    <Fact>
    Public Sub DimsCombineMergesThePickedSegments()
        ' The dimension references walls 8, 9 and 6, whose centre lines lie at x = 0, 20 and 40:
        ' two segments of 20.
        Dim doc = PluginSession.Open(model(dimType,
            "Dimension	id=41	cat=OST_Dimensions	type=40	ownerview=20	loc=C Line 0 -5 0 40 -5 0	x.refs:E=8 9 6	sel=1"))
        ' Both segments are picked in the list, so both are merged.
        PluginSession.WhenShown("dataViewGridForm", AddressOf all)
        run("dimsCombine")
        Dim d = New FilteredElementCollector(doc).OfClass(GetType(Dimension)).Cast(Of Dimension)().Single()
        ' The middle reference is dropped; 8 to 6 spans the full 40.
        Assert.Equal({8, 6}, d.References.Cast(Of Reference)().Select(Function(r) r.ElementId.IntegerValue))
        Assert.Equal(40.0, d.Value.Value, 6)
    End Sub

    <Fact>
    Public Sub DimsJoinMakesOneDimensionOfTwoWithoutTheSharedPoint()
        ' The two dimensions share wall 9; the second lies on another line, y = -8.
        Dim doc = PluginSession.Open(model(dimType,
            "Dimension	id=41	cat=OST_Dimensions	type=40	ownerview=20	loc=C Line 0 -5 0 20 -5 0	x.refs:E=8 9	sel=1",
            "Dimension	id=42	cat=OST_Dimensions	type=40	ownerview=20	loc=C Line 20 -8 0 40 -8 0	x.refs:E=9 6	sel=1"))
        run("dimsJoin")
        Dim d = New FilteredElementCollector(doc).OfClass(GetType(Dimension)).Cast(Of Dimension)().Single()
        ' The shared reference 9 appears once, and the joined dimension keeps the first one's line
        ' at y = -5.
        Assert.Equal({8, 9, 6}, d.References.Cast(Of Reference)().Select(Function(r) r.ElementId.IntegerValue))
        Assert.Equal(-5.0, d.Curve.GetEndPoint(0).Y)
    End Sub

    <Fact>
    Public Sub GridsAndLevelsSetsTheGridsExtentsInTheView()
        Dim doc = PluginSession.Open(model(
            "Grid	id=30	name=A	cat=OST_Grids	loc=C Line -5 -5 0 -5 25 0",
            "Grid	id=31	name=B	cat=OST_Grids	loc=C Line 45 -5 0 45 25 0"))
        PluginSession.WhenShown("gridsForm", Sub(f)
                                                ' 2D extents for grids only, with bubbles at both
                                                ' ends and no propagation to other views.
                                                check(f, "rb2DExtent", "cbGrids", "-cbLevels", "rbBoth", "-cbProp", "-cbMax")
                                                press(f, "cmdOK")
                                            End Sub)
        run("gridsAndLevels")
        Dim v = doc.ActiveView
        For Each g In {30, 31}.Select(Function(i) DirectCast(doc.GetElement(New ElementId(i)), DatumPlane))
            Assert.Equal(DatumExtentType.ViewSpecific, g.GetDatumExtentTypeInView(DatumEnds.End0, v))
            Assert.Equal(DatumExtentType.ViewSpecific, g.GetDatumExtentTypeInView(DatumEnds.End1, v))
        Next
        ' The level was not chosen, so its extent in the view stays Model.
        Assert.Equal(DatumExtentType.Model, DirectCast(doc.GetElement(New ElementId(2)), DatumPlane).GetDatumExtentTypeInView(DatumEnds.End0, v))
    End Sub

    Private Shared Function dims(doc As Document) As List(Of Dimension)
        ' Ordered by id, which here is the order the command created them.
        Return New FilteredElementCollector(doc).OfClass(GetType(Dimension)).Cast(Of Dimension)().OrderBy(Function(d) d.Id.IntegerValue).ToList()
    End Function

    ' Wall 5 picked, then the point (20,-5) where its dimensions go.
    Private Shared Function pickedWall() As String
        ' The pick point is added to the document line; "sel=1" marks wall 5, the only wall whose
        ' location contains "0 0 0 40 0 0".
        Return model(dimType).Replace("activeview=20", "activeview=20	x.picks:s=20 -5 0").Replace("0 0 0 40 0 0", "0 0 0 40 0 0	sel=1")
    End Function

    ' The dimension settings as a user sets them (dimSettings): the spacing in millimetres on paper, an overall dimension,
    ' no openings, grids, offset texts or core faces.
    Private Shared Sub dimSettings(spacing As String)
        ' The settings are a command of their own, storing these values; the dimensioning commands
        ' run afterwards read them.
        PluginSession.WhenShown("dimSettingsForm", Sub(f)
                                                      PluginSession.Ctl(Of TextBox)(f, "tbSpacing").Text = spacing
                                                      check(f, "cbOverall", "-cbOpenings", "-cbGrids", "-cbOffsetDims", "-cbCore")
                                                      ok(f)
                                                  End Sub)
        run("dimSettings")
    End Sub

    <Fact>
    Public Sub DimsAlongWallChainsTheFacesOfTheWallsCrossingThePickedWallAndAddsTheOverallDimension()
        Dim doc = PluginSession.Open(pickedWall())
        dimSettings("5")
        run("dimsAlongWall")
        Dim chain = dims(doc)(0), overall = dims(doc)(1)
        ' Distinct is needed because a wall gives a reference for each face it adds; the chain
        ' meets picked wall 5 and the three walls crossing it, at x = 0, 20 and 40.
        Assert.Equal(New Integer() {5, 8, 9, 6}, chain.References.Cast(Of Reference)().Select(Function(r) r.ElementId.IntegerValue).Distinct())
        ' 0.656167979 ft is the 200 mm thickness, from one face of a wall to the other.
        Assert.Contains(chain.Segments.Cast(Of DimensionSegment)(), Function(g) Math.Abs(g.Value.Value - 0.656167979) < 0.000001)
        ' The overall dimension runs from the chain's first reference to its last.
        Assert.Equal({chain.References.Item(0).ElementId, chain.References.Item(chain.References.Size - 1).ElementId}, overall.References.Cast(Of Reference)().Select(Function(r) r.ElementId))
        Assert.Equal(2, dims(doc).Count)
        ' A 3D view looking down is no plan: the command says so and dimensions nothing.
        doc = PluginSession.Open(pickedWall().Replace("activeview=20", "activeview=60") & vbLf & "View3D	id=60	name=Top	cat=OST_Views	type=18	x.viewtype:s=ThreeD	p.VIEW_SCALE:i=100")
        Assert.Contains("only works in plan views", run("dimsAlongWall"))
        Assert.Empty(dims(doc))
    End Sub

    <Fact>
    Public Sub DimSettingsSpacingSetsTheGapBetweenStackedDimensions()
        Dim doc = PluginSession.Open(pickedWall())
        ' A spacing of 10 mm, twice the other tests' 5.
        dimSettings("10")
        run("dimsAlongWall")
        ' 10 mm on paper at 1:100 is 1 m in the model.
        Assert.Equal(1000 / 304.8, dims(doc)(0).Curve.GetEndPoint(0).Y - dims(doc)(1).Curve.GetEndPoint(0).Y, 6)
    End Sub

    <Fact>
    Public Sub DimsCrossingWallsChainsTheFacesOfTheWallsAlongThePickedLine()
        ' The picked line runs from (-5,10) to (45,10), across walls 8, 9 and 6 in the middle of
        ' the bays.
        Dim doc = PluginSession.Open(model(dimType).Replace("activeview=20", "activeview=20	x.picks:s=-5 10 0;45 10 0"))
        dimSettings("5")
        run("dimsCrossingWalls")
        Dim d = dims(doc).Single()
        ' Each crossed wall gives both its faces, in order along the line.
        Assert.Equal(New Integer() {8, 8, 9, 9, 6, 6}, d.References.Cast(Of Reference)().Select(Function(r) r.ElementId.IntegerValue))
        ' With centre lines at 0, 20 and 40 and faces 0.328 either side, the faces lie at -0.328,
        ' 0.328, 19.672, 20.328, 39.672 and 40.328: 0.656 of wall and 19.344 between walls, in
        ' turn.
        Assert.Equal({0.656, 19.344, 0.656, 19.344, 0.656}, d.Segments.Cast(Of DimensionSegment)().Select(Function(g) Math.Round(g.Value.Value, 3)))
    End Sub

    <Fact>
    Public Sub DimsCrossingWallsWithGridsDimensionsTheGridsOfALineThatCrossesNoWall()
        ' The line at y = 23 passes beyond the walls, which end at y = 20, and crosses grid A at x
        ' = -5 and grid B at x = 45.
        Dim doc = PluginSession.Open(model(dimType, "Grid	id=30	name=A	cat=OST_Grids	loc=C Line -5 -5 0 -5 25 0",
                                           "Grid	id=31	name=B	cat=OST_Grids	loc=C Line 45 -5 0 45 25 0").Replace("activeview=20", "activeview=20	x.picks:s=-10 23 0;50 23 0"))
        dimSettings("5")
        ' A second run of the settings, now with grids ticked; the spacing is not touched in this
        ' one.
        PluginSession.WhenShown("dimSettingsForm", Sub(f)
                                                      check(f, "cbGrids")
                                                      ok(f)
                                                  End Sub)
        run("dimSettings")
        run("dimsCrossingWalls")
        ' No wall is crossed, so the dimension holds the two grids alone.
        Assert.Equal({30, 31}, dims(doc).Single().References.Cast(Of Reference)().Select(Function(r) r.ElementId.IntegerValue))
    End Sub

    <Fact>
    Public Sub DimTextFitMovesTheTextOfASegmentTooShortForIt()
        ' Two faces each of walls 8 and 9 along y = 10 give segments of 0.656 (wall 8), 19.344
        ' (the room) and 0.656 (wall 9).
        Dim doc = PluginSession.Open(model(dimType,
            "Dimension	id=41	cat=OST_Dimensions	type=40	ownerview=20	loc=C Line -5 10 0 45 10 0	x.refs:E=8 8 9 9	x.refgeo:s=2:SURFACE;4:SURFACE;4:SURFACE;2:SURFACE	p.DIM_LEADER:i=0	sel=1"))
        dimSettings("5")
        run("dimTextFit")
        ' 200 mm is too short for its text at 1:100: the texts of the walls' widths move beside them, above the line;
        ' the room's 5896 stays in the middle of its segment.
        Dim segs = dims(doc).Single().Segments.Cast(Of DimensionSegment)().ToList()
        ' 19.344 ft × 304.8 ≈ 5896 mm; that segment runs from 0.328 to 19.672, so its middle is x
        ' = 10.
        Assert.True(segs(1).TextPosition.IsAlmostEqualTo(New XYZ(10, 10, 0)))
        ' Wall 8's inner face is at x = 0.328; the moved text lies past it.
        Assert.True(segs(0).TextPosition.X > 0.33 AndAlso segs(0).TextPosition.Y > 10)
        ' Likewise past wall 9's far face at x = 20.328.
        Assert.True(segs(2).TextPosition.X > 20.33 AndAlso segs(2).TextPosition.Y > 10)
    End Sub

    ' Rooms 101 and 102 either side of wall 9, with a door in wall 5 and one in wall 9; 
    Private Shared ReadOnly roomsAndDoors As String() = {
        "Architecture.Room	id=14	name=	cat=OST_Rooms	level=2	loc=P 10 10 0 0	x.boundary:s=Line 0 0 0 20 0 0@5;Line 20 0 0 20 20 0@9;Line 20 20 0 0 20 0@7;Line 0 20 0 0 0 0@8	p.ROOM_NUMBER@Number:s=101	p.ROOM_NAME@Name:s=Office	p.ROOM_PHASE@Phase:e=1",
        "Architecture.Room	id=15	name=	cat=OST_Rooms	level=2	loc=P 30 10 0 0	x.boundary:s=Line 20 0 0 40 0 0@5;Line 40 0 0 40 20 0@6;Line 40 20 0 20 20 0@7;Line 20 20 0 20 0 0@9	p.ROOM_NUMBER@Number:s=102	p.ROOM_NAME@Name:s=Meeting	p.ROOM_PHASE@Phase:e=1",
        "Family	id=10	name=Single-Flush	x.familycategory:e=-2000023",
        "FamilySymbol	id=11	name=0915 x 2134mm	cat=OST_Doors	host=10",
        "FamilyInstance	id=12	name=0915 x 2134mm	cat=OST_Doors	type=11	level=2	host=5	loc=P 10 0 0 0	x.bbmin:x=8.5 -0.33 0	x.bbmax:x=11.5 0.33 7	x.toroom:e=14	p.ALL_MODEL_MARK@Mark:s=101-1",
        "FamilyInstance	id=13	name=0915 x 2134mm	cat=OST_Doors	type=11	level=2	host=9	loc=P 20 10 0 4.71238898038469	x.bbmin:x=19.67 8.5 0	x.bbmax:x=20.33 11.5 7	x.fromroom:e=14	x.toroom:e=15	p.ALL_MODEL_MARK@Mark:s=102-1"}

    <Fact>
    Public Sub TagViewTagsTheDoorsInTheView()
        ' Two rooms either side of wall 9, a door in wall 5 and a door in wall 9.
        Dim doc = PluginSession.Open(model(roomsAndDoors))
        PluginSession.WhenShown("tagViewForm", Sub(f)
                                                  Dim cats = PluginSession.Ctl(Of CheckedListBox)(f, "cblCats")
                                                  For i = 0 To cats.Items.Count - 1
                                                      ' Only the Doors category is ticked.
                                                      cats.SetItemChecked(i, cats.Items(i).ToString() = "Doors")
                                                  Next
                                                  check(f, "-cbDelExi", "-cbClashDetect", "-cbIncLinks", "-cbSubFamilies", "-cbSideTag")
                                                  press(f, "cmdOK")
                                              End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        ' After its results the command shows its form again; this second handler cancels it,
        ' which ends the command.
        PluginSession.WhenShown("tagViewForm", Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
        run("tagView")
        Dim tags = New FilteredElementCollector(doc).OfClass(GetType(IndependentTag)).Cast(Of IndependentTag)().ToList()
        ' One tag for each door: 12 in wall 5 and 13 in wall 9.
        Assert.Equal(New Integer() {12, 13}, tags.SelectMany(Function(t) t.GetTaggedLocalElementIds()).Select(Function(i) i.IntegerValue).OrderBy(Function(i) i))
    End Sub

    <Fact>
    Public Sub PickAPointShowsThePickedPointAndWhereItFallsThroughThePickedLink()
        ' The link is placed 100 along x and selected, and the picked point is (10,5,0).
        PluginSession.Open(model("RevitLinkInstance	id=30	name=Structure.rvt	cat=OST_RvtLinks	loc=P 100 0 0 0	sel=1").Replace("activeview=20", "activeview=20	x.picks:s=10 5 0"))
        Dim output = run("pickapointclass")
        Assert.Contains("Point: 10.00,5.00,0.00", output)
        ' The linked point is the picked x plus the link's 100, printed with two decimals.
        Assert.Contains("Linked Point: 110.00,5.00,0.00", output)
    End Sub

    <Fact>
    Public Sub CleanupBadTextListsTheTextNotesInAWorkbook()
        PluginSession.Open(model(
            "TextNoteType	id=29	name=2.5mm Arial	cat=OST_TextNotes",
            "TextNote	id=30	name=	cat=OST_TextNotes	type=29	ownerview=20	loc=P 5 5 0 0	x.text:s=FIRE EXIT",
            "TextNote	id=31	name=	cat=OST_TextNotes	type=29	ownerview=20	loc=P 25 5 0 0	x.text:s=Riser & duct"))
        ' The plug-in's save folder (its SaveTo setting, read at start and changed by any file dialog since): a folder of
        ' this test's own.
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "zentadex-text-" & Guid.NewGuid().ToString("N"))).FullName & "/"
        ' The command's field is set directly, as if it had been read at start.
        PluginSession.SetCommandField("arSaveTo", folder)
        ' The workbook is written into that folder under this name.
        Dim book = folder & "textnotes.txt"
        ' Opening the workbook in its default program (Process.Start on the file) needs a desktop, which this machine
        ' lacks: the command stops there, after writing it.
        Assert.Contains("openFileInDefApp", PluginSession.Run("ZentaDex.cleanupBadText"))
        ' The workbook is a zip of XML parts; the text of every XML part is joined and searched.
        Using z = IO.Compression.ZipFile.OpenRead(book)
            Dim text = String.Concat(z.Entries.Where(Function(e) e.FullName.EndsWith(".xml")).Select(Function(e) New StreamReader(e.Open()).ReadToEnd()))
            ' Each note's text comes before its id; the "&" of the second note is written as
            ' "&amp;" in the XML.
            Assert.Matches(">FIRE EXIT<.*?>30<", text)
            Assert.Matches(">Riser &amp; duct<.*?>31<", text)
        End Using
    End Sub

    <Fact>
    Public Sub KeynoteOpensTheProjectsKeynoteFileInKeynoteExe()
        ' A path of its own, so a process found by it belongs to this test.
        Dim keynotes = Path.Combine(Path.GetTempPath(), "keynotes-" & Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(keynotes, "A100" & vbTab & "Walls" & vbCrLf)
        ' The keynote table's external path points at the file written above.
        PluginSession.Open(model("KeynoteTable	id=30	name=Standard Keynotes	x.extpath:s=" & keynotes))
        run("keynote")
        ' Keynote.exe, started beside the plug-in with the file, runs in a process of its own.
        Dim started = Directory.GetDirectories("/proc").Select(Function(d) Path.GetFileName(d)).Where(Function(d) d.All(AddressOf Char.IsDigit)).
            Where(Function(pid) File.Exists("/proc/" & pid & "/cmdline") AndAlso File.ReadAllText("/proc/" & pid & "/cmdline").Contains("Keynote.exe") AndAlso
                                File.ReadAllText("/proc/" & pid & "/cmdline").Contains(keynotes)).ToList()
        ' Killed before the assert, so the started process does not outlive the test whether it
        ' passes or fails.
        For Each pid In started
            Process.GetProcessById(CInt(pid)).Kill()
        Next
        ' Exactly one process was started with the file.
        Assert.Single(started)
    End Sub

    <Fact>
    Public Sub TextOnCurveTagsEveryRoomWithItsNameInModelText()
        ' No Letter family yet: the plug-in's is loaded (Yes).
        Dim doc = PluginSession.Open(model(roomsAndDoors))
        PluginSession.WhenShown("textOnCurveForm", Sub(f)
                                                      ' The letter type "Letter", elevation 0, model text,
                                                      ' links left out; cmdTagRooms tags every room.
                                                      PluginSession.Ctl(Of ComboBox)(f, "comboLetterType").Text = "Letter"
                                                      PluginSession.Ctl(Of TextBox)(f, "tbElev").Text = "0"
                                                      check(f, "cbModelText", "-cbIncLinks")
                                                      press(f, "cmdTagRooms")
                                                  End Sub)
        Dim log As List(Of String) = Nothing
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                       ' The results list is kept to check its lines.
                                                       log = rows(f)
                                                       ok(f)
                                                   End Sub)
        ' The form comes back after the run and is cancelled to end the command.
        PluginSession.WhenShown("textOnCurveForm", Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
        run("textOnCurve")
        ' A letter instance at each room's point, reading its name and keeping its reference.
        Dim letters = New FilteredElementCollector(doc).OfClass(GetType(FamilyInstance)).Cast(Of FamilyInstance)().Where(Function(x) x.Symbol.Name = "letter").
            OrderBy(Function(n) DirectCast(n.Location, LocationPoint).Point.X).ToList()
        Assert.Equal({"Office", "Meeting"}, letters.Select(Function(n) n.LookupParameter("Letter").AsString()))
        Assert.Equal({10.0, 30.0}, letters.Select(Function(n) DirectCast(n.Location, LocationPoint).Point.X))
        ' Each letter carries a non-empty RoomID.
        Assert.All(letters, Sub(n) Assert.NotEqual("", n.LookupParameter("RoomID").AsString()))
        ' Each log row is the action, the room name and the phase.
        Assert.Equal({"Create Room Tag|Office|New Construction", "Create Room Tag|Meeting|New Construction"}, log)
    End Sub

    <Fact>
    Public Sub SetupPointsMarksTheCornersOfTheConcreteItemsNumberedFromTheirMajorPoint()
        ' Column 38 is concrete by its material and column 39 has none, so only 38 is marked; its
        ' box runs from 9 to 11 in x and y.
        Dim doc = PluginSession.Open(model(
            "Material	id=35	name=Concrete - Cast-in-Place	cat=OST_Materials",
            "Family	id=36	name=Column	x.familycategory:e=-2100061",
            "FamilySymbol	id=37	name=600 x 600	cat=OST_StructuralColumns	host=36",
            "FamilyInstance	id=38	name=600 x 600	cat=OST_StructuralColumns	type=37	level=2	loc=P 10 10 0 0	x.bbmin:x=9 9 0	x.bbmax:x=11 11 10	x.material:e=35",
            "FamilyInstance	id=39	name=600 x 600	cat=OST_StructuralColumns	type=37	level=2	loc=P 30 10 0 0	x.bbmin:x=29 9 0	x.bbmax:x=31 11 10"))
        PluginSession.WhenShown("setupPointsForm", Sub(f)
                                                      PluginSession.Ctl(Of TextBox)(f, "tbPrefix").Text = "SOP"
                                                      PluginSession.Ctl(Of TextBox)(f, "tbStartNo").Text = "1"
                                                      ' The first point is the major point; suffixes,
                                                      ' centres, curves, nested families and concrete
                                                      ' walls are left out.
                                                      check(f, "cbFirstIsMajor", "-cbSuffix", "-cbCenter", "-cbCurves", "-cbNested", "-cbConcreteWalls")
                                                      press(f, "cmdMarkAll")
                                                  End Sub)
        Dim log As List(Of String) = Nothing
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                       log = rows(f)
                                                       ok(f)
                                                   End Sub)
        run("setupPoints")
        ' The corners of the concrete column 38, each at its base; the first is the major point. Column 39 is not concrete.
        Dim marks = New FilteredElementCollector(doc).OfClass(GetType(FamilyInstance)).Cast(Of FamilyInstance)().Where(Function(x) x.Symbol.Family.Name = "SetoutPoint").
            OrderBy(Function(m) m.LookupParameter("Mark").AsString()).ToList()
        ' Sorted as strings: the major mark SOP1 comes first, then its minor points .1 to .3.
        Assert.Equal({"SOP1", "SOP1.1", "SOP1.2", "SOP1.3"}, marks.Select(Function(m) m.LookupParameter("Mark").AsString()))
        ' The four corners of the 9-to-11 box at its base z = 0, in the order of their marks.
        Assert.Equal({"9 11 0", "9 9 0", "11 11 0", "11 9 0"}, marks.Select(Function(m) DirectCast(m.Location, LocationPoint).Point).Select(Function(p) p.X & " " & p.Y & " " & p.Z))
        ' Their project coordinates, in millimetres, in their parameters and the log.
        Assert.Equal({"2743", "3353", "0"}, {"SetoutX", "SetoutY", "SetoutZ"}.Select(Function(n) marks(0).LookupParameter(n).AsString()))
        ' The log row is the marker's id, its mark and the three values; 9 ft × 304.8 = 2743.2 mm
        ' and 11 ft × 304.8 = 3352.8 mm, rounded.
        Assert.Contains(marks(0).Id.ToString() & "|SOP1|2743|3353|0", log)
    End Sub

    ' ---- the rules the jobs rest on ----

    ' A door of a family in wall 5 with a clear width of 900 and the approaches given ("ExtHinge=1 ExtFront=1 ..."),
    ' its approach spaces still 0.
    Private Shared Function ddaDoor(id As Integer, family As String, wallThickness As Integer, approaches As String) As String()
        ' Every approach value starts at 0, so a value read back was written by the command.
        Dim pars = String.Join("	", "DDA_WL DDA_WH DDA_LExt DDA_WLint DDA_WHint DDA_Lint".Split(" "c).Select(Function(p) "p:" & p & ":d=0"))
        ' A flag is 1 when "Name=1" appears in approaches; "IntHinge=1" does not contain
        ' "ExtHinge=1", so the sides stay apart.
        Dim flags = String.Join("	", "ExtHinge ExtLatch ExtFront IntHinge IntLatch IntFront".Split(" "c).Select(Function(a) "p:DDA_" & a & ":i=" & If(approaches.Contains(a & "=1"), 1, 0)))
        ' The ids follow from id: the family at id, its type at id + 1, the door at id + 2, which
        ' is the id the tests read.
        Return {"Family	id=" & id & "	name=" & family & "	x.familycategory:e=-2000023",
                "FamilySymbol	id=" & (id + 1) & "	name=900	cat=OST_Doors	host=" & id,
                "FamilyInstance	id=" & (id + 2) & "	name=900	cat=OST_Doors	type=" & (id + 1) & "	level=2	host=5	loc=P 10 0 0 0	p.ALL_MODEL_MARK@Mark:s=D" & id & "	p:ClearWidth:d=900	p:WallThickness:d=" & wallThickness & "	" & flags & "	" & pars & "	p.DOOR_WIDTH@Width:d=3"}
    End Function

    Private Shared Function approach(doc As Document, door As Integer, ParamArray pars() As String) As Double()
        ' One value per parameter name, in the order given.
        Return pars.Select(Function(p) num(doc.GetElement(New ElementId(door)), p)).ToArray()
    End Function

    <Fact>
    Public Sub DdaSlidingDoorsAddTheWallThicknessUpTo300ButCavitySlidersNone()
        ' Two doors in 350 mm walls, each with the exterior hinge approach: a sliding door (ids 30
        ' to 32) and a cavity slider (40 to 42).
        Dim doc = PluginSession.Open(model(ddaDoor(30, "Door-SLD", 350, "ExtHinge=1").Concat(ddaDoor(40, "Door-SLD-CAV", 350, "ExtHinge=1")).ToArray()))
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        run("dda")
        ' Hinge (slide) side: L 1280, WL 395, WH 1510 - 900, each with the allowance.
        Assert.Equal({1580.0, 695, 910}, approach(doc, 32, "DDA_LExt", "DDA_WL", "DDA_WH"))
        ' The cavity slider gets the base values; the sliding door adds the 350 wall thickness
        ' capped at 300: 1280 + 300 = 1580, 395 + 300 = 695 and 610 + 300 = 910.
        Assert.Equal({1280.0, 395, 610}, approach(doc, 42, "DDA_LExt", "DDA_WL", "DDA_WH"))
    End Sub

    <Fact>
    Public Sub DdaHingeAndLatchSideTogetherAreEitherSideAndClearTheFrontApproach()
        ' Hinge, latch and front approaches all set on the exterior side.
        Dim doc = PluginSession.Open(model(ddaDoor(30, "Door-Hinged", 200, "ExtHinge=1 ExtLatch=1 ExtFront=1")))
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        run("dda")
        ' Against the hinge side alone in the first dda test (LExt 1185, WL 340, WH 510), both
        ' sides give LExt 1210 and WL 660, with the same WH.
        Assert.Equal({1210.0, 660, 510}, approach(doc, 32, "DDA_LExt", "DDA_WL", "DDA_WH"))
        ' The front flag is cleared by the command.
        Assert.Equal(0, doc.GetElement(New ElementId(32)).LookupParameter("DDA_ExtFront").AsInteger())
    End Sub

    <Fact>
    Public Sub DdaRefusesAProjectNotInMillimetres()
        ' The project's length unit is set to feet.
        Dim doc = PluginSession.Open(model(ddaDoor(30, "Door-Hinged", 200, "ExtHinge=1")).Replace("activeview=20", "activeview=20	x.units.length:s=autodesk.unit:feet"))
        Assert.Contains("requires project units of Millimeters", run("dda"))
        ' The approach values stay at 0.
        Assert.Equal({0.0, 0, 0}, approach(doc, 32, "DDA_LExt", "DDA_WL", "DDA_WH"))
    End Sub

    <Fact>
    Public Sub TextCaseAppliesOnlyTheRowsPickedInThePreview()
        ' Room 14's name is made lower-case, so a change to it would show.
        Dim doc = PluginSession.Open(model(roomsAndDoors).Replace("ROOM_NAME@Name:s=Office", "ROOM_NAME@Name:s=office"))
        PluginSession.WhenShown("TextForm", Sub(f)
                                               check(f, "rbCaseUpper", "cbRooms", "-cbNotes", "-cbViews", "-cbMaterials", "-cbFamilyNames", "-cbPars", "-cbPrefix",
                                                     "-cbSelectViews", "-cbStartUpper", "-cbReplace", "-cbAddMatCode", "-cbMatName", "-cbScale", "-cbViewType")
                                               press(f, "OK")
                                           End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                       Dim grid = PluginSession.Ctl(Of DataGridView)(f, "DataGridView")
                                                       ' The grid's first selection is cleared, then only
                                                       ' the Meeting row, its name in cell 2, is picked.
                                                       grid.ClearSelection()
                                                       grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(2).Value) = "Meeting").Selected = True
                                                       ok(f)
                                                   End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        run("Text")
        ' The unpicked room keeps its lower case.
        Assert.Equal({"office", "MEETING"}, {14, 15}.Select(Function(i) doc.GetElement(New ElementId(i)).Name))
    End Sub

    <Fact>
    Public Sub TextCaseLeadsViewNamesWithTheirScaleButNotSheets()
        ' A sheet is added beside view 20.
        Dim doc = PluginSession.Open(model("ViewSheet	id=21	name=Ground Floor Plan	cat=OST_Sheets	x.viewtype:s=DrawingSheet	p.SHEET_NUMBER@Sheet Number:s=A101"))
        PluginSession.WhenShown("TextForm", Sub(f)
                                               check(f, "rbCaseNone", "cbViews", "cbScale", "-cbRooms", "-cbNotes", "-cbMaterials", "-cbFamilyNames", "-cbPars", "-cbPrefix",
                                                     "-cbSelectViews", "-cbStartUpper", "-cbReplace", "-cbAddMatCode", "-cbMatName", "-cbViewType")
                                               press(f, "OK")
                                           End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf all)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        run("Text")
        ' The view's name is led by its scale, 100, and an underscore; the sheet keeps its name.
        Assert.Equal({"100_Level 1", "Ground Floor Plan"}, {20, 21}.Select(Function(i) doc.GetElement(New ElementId(i)).Name))
    End Sub

    <Fact>
    Public Sub TextCaseLeadsViewNamesWithTheirTypeAndLeavesTheTypeName()
        Dim doc = PluginSession.Open(model())
        PluginSession.WhenShown("TextForm", Sub(f)
                                               check(f, "rbCaseUpper", "cbViews", "cbViewType", "-cbScale", "-cbRooms", "-cbNotes", "-cbMaterials", "-cbFamilyNames", "-cbPars", "-cbPrefix",
                                                     "-cbSelectViews", "-cbStartUpper", "-cbReplace", "-cbAddMatCode", "-cbMatName")
                                               press(f, "OK")
                                           End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf all)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        run("Text")
        ' The view family type's name leads the view name before upper case applies to the whole;
        ' type 17 itself keeps its name.
        Assert.Equal({"FLOOR PLAN_LEVEL 1", "Floor Plan"}, {20, 17}.Select(Function(i) doc.GetElement(New ElementId(i)).Name))
    End Sub

    <Fact>
    Public Sub TextCasePrefixesTheViewsAndTypesPickedWithMaterialParametersOn()
        Dim doc = PluginSession.Open(model())
        PluginSession.WhenShown("TextForm", Sub(f)
                                               check(f, "rbCaseNone", "cbViews", "cbFamilyNames", "cbMaterials", "cbPars", "cbPrefix", "-cbRooms", "-cbNotes", "-cbScale", "-cbViewType",
                                                     "-cbSelectViews", "-cbStartUpper", "-cbReplace", "-cbAddMatCode", "-cbMatName")
                                               PluginSession.Ctl(Of TextBox)(f, "tbPrefix").Text = "P_"
                                               press(f, "OK")
                                           End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf all)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        run("Text")
        ' "P_" is put before both the view name and the wall type name.
        Assert.Equal({"P_Level 1", "P_Generic - 200mm"}, {20, 4}.Select(Function(i) doc.GetElement(New ElementId(i)).Name))
    End Sub

    <Fact>
    Public Sub TextCaseInTheCurrentViewWritesTheParametersItLists()
        Dim doc = PluginSession.Open(model("Architecture.Room	id=14	name=	cat=OST_Rooms	level=2	loc=P 10 10 0 0	p.ROOM_NUMBER@Number:s=101	p.ROOM_NAME@Name:s=office	p:Comments:s=north side"))
        PluginSession.WhenShown("TextForm", Sub(f)
                                               check(f, "rbCaseUpper", "cbRooms", "cbPars", "-cbNotes", "-cbViews", "-cbMaterials", "-cbFamilyNames", "-cbPrefix",
                                                     "-cbSelectViews", "-cbStartUpper", "-cbReplace", "-cbAddMatCode", "-cbMatName", "-cbScale", "-cbViewType")
                                               ' cmdCurView works on the current view alone.
                                               press(f, "cmdCurView")
                                           End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        run("Text")
        Dim room = doc.GetElement(New ElementId(14))
        ' With parameters ticked, the Comments value is changed too.
        Assert.Equal({"OFFICE", "NORTH SIDE"}, {room.Name, room.LookupParameter("Comments").AsString()})
    End Sub

    <Fact>
    Public Sub BatchTextTiesTheFindTextToTheStartWithACaret()
        ' "Generic" lies inside one value and at the start of the other.
        Dim doc = PluginSession.Open(model("Element	id=30	name=Note	cat=OST_GenericModel	p:Comments:s=Non-Generic	p:Description:s=Generic finish"))
        PluginSession.WhenShown("batchTextForm", Sub(f)
                                                    PluginSession.Ctl(Of TextBox)(f, "tbFrom").Text = "^Generic"
                                                    PluginSession.Ctl(Of TextBox)(f, "tbTo").Text = "Basic"
                                                    check(f, "cbTypes", "-cbElem", "cbPars", "-cbIgnoreCase")
                                                    ok(f)
                                                End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        run("batchText")
        Dim e = doc.GetElement(New ElementId(30))
        ' Only the value that starts with "Generic" changes.
        Assert.Equal({"Non-Generic", "Basic finish"}, {"Comments", "Description"}.Select(Function(n) e.LookupParameter(n).AsString()))
        ' The type name starts with "Generic" too.
        Assert.Equal("Basic - 200mm", doc.GetElement(New ElementId(4)).Name)
    End Sub

    <Fact>
    Public Sub DimsJoinRefusesDimensionsThatAreNotParallel()
        ' The second dimension runs along y at x = -5, across the first.
        Dim doc = PluginSession.Open(model(dimType,
            "Dimension	id=41	cat=OST_Dimensions	type=40	ownerview=20	loc=C Line 0 -5 0 20 -5 0	x.refs:E=8 9	sel=1",
            "Dimension	id=42	cat=OST_Dimensions	type=40	ownerview=20	loc=C Line -5 0 0 -5 20 0	x.refs:E=5 7	sel=1"))
        Assert.Contains("Dimensions are not parallel", run("dimsJoin"))
        ' Both dimensions remain as they were.
        Assert.Equal({41, 42}, dims(doc).Select(Function(d) d.Id.IntegerValue))
    End Sub

    <Fact>
    Public Sub GridsAndLevelsPropagatesTheViewsGridExtentsToTheOtherPlans()
        ' A second plan, view 21, on level 3.
        Dim doc = PluginSession.Open(model(
            "ViewPlan	id=21	name=Level 2	cat=OST_Views	type=17	level=3	x.viewtype:s=FloorPlan	p.VIEW_SCALE:i=100",
            "Grid	id=30	name=A	cat=OST_Grids	loc=C Line -5 -5 0 -5 25 0"))
        PluginSession.WhenShown("gridsForm", Sub(f)
                                                ' Bubbles left as they are, and propagation ticked.
                                                check(f, "rb2DExtent", "cbGrids", "-cbLevels", "rbBubNoChange", "cbProp", "-cbMax")
                                                press(f, "cmdOK")
                                            End Sub)
        run("gridsAndLevels")
        Dim g = DirectCast(doc.GetElement(New ElementId(30)), DatumPlane)
        ' View 21 now holds the grid's end as view-specific too.
        Assert.Equal(DatumExtentType.ViewSpecific, g.GetDatumExtentTypeInView(DatumEnds.End1, DirectCast(doc.GetElement(New ElementId(21)), Autodesk.Revit.DB.View)))
    End Sub

    <Fact>
    Public Sub TagViewLeavesDoorsAlreadyTaggedInTheView()
        Dim doc = PluginSession.Open(model(roomsAndDoors))
        ' The same answers serve both passes; the command shows its form again after each run.
        Dim tagDoors = Sub(f As Form)
                           Dim cats = PluginSession.Ctl(Of CheckedListBox)(f, "cblCats")
                           For i = 0 To cats.Items.Count - 1
                               cats.SetItemChecked(i, cats.Items(i).ToString() = "Doors")
                           Next
                           check(f, "-cbDelExi", "-cbClashDetect", "-cbIncLinks", "-cbSubFamilies", "-cbSideTag")
                           press(f, "cmdOK")
                       End Sub
        Dim second As List(Of String) = Nothing
        ' First pass tags the doors and confirms; second pass does the same and keeps its results
        ' list; then the form is cancelled.
        PluginSession.WhenShown("tagViewForm", tagDoors)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        PluginSession.WhenShown("tagViewForm", tagDoors)
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                       second = rows(f)
                                                       ok(f)
                                                   End Sub)
        PluginSession.WhenShown("tagViewForm", Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
        run("tagView")
        ' Still two tags: the second pass adds none.
        Assert.Equal(2, New FilteredElementCollector(doc).OfClass(GetType(IndependentTag)).Count())
        ' Each door already tagged gives a row starting "Doors|Ignoring tagged item".
        Assert.Equal(2, second.Where(Function(r) r.StartsWith("Doors|Ignoring tagged item")).Count())
    End Sub

    <Fact>
    Public Sub TagViewClashDetectPlacesATagPastFourTakenSpots()
        ' A section looking at door 101-1, with tags below the door and at its left in the view: its tag goes to its right.
        Dim doc = PluginSession.Open(model(roomsAndDoors.Concat({
            "ViewSection	id=50	name=Section A	cat=OST_Views	x.viewtype:s=Section	x.origin:x=10 5 0	x.right:x=-1 0 0	x.up:x=0 0 1	x.viewdir:x=0 1 0	x.crop.min:x=-15 -1 -10	x.crop.max:x=15 12 0	p.VIEWER_CROP_REGION:i=1	p.VIEWER_BOUND_OFFSET_FAR:d=10	p.VIEW_PHASE@Phase:e=1",
            "IndependentTag	id=51	cat=OST_MultiCategoryTags	ownerview=50	loc=P 10 0 -0.5 0	x.tagged:e=5	x.bbmin:x=7 -1 -1	x.bbmax:x=13 1 -0.05",
            "IndependentTag	id=52	cat=OST_MultiCategoryTags	ownerview=50	loc=P 12 0 3.5 0	x.tagged:e=5	x.bbmin:x=11.4 -1 2	x.bbmax:x=13 1 5"}).ToArray()).Replace("activeview=20", "activeview=50"))
        ' Each call answers one run of the command: the named categories ticked, clash detection
        ' on, the given origin clicked, and the reopened form cancelled.
        Dim tagView = Sub(tagged As String(), origin As String)
                          PluginSession.WhenShown("tagViewForm", Sub(f)
                                                                     Dim cats = PluginSession.Ctl(Of CheckedListBox)(f, "cblCats")
                                                                     For i = 0 To cats.Items.Count - 1
                                                                         cats.SetItemChecked(i, tagged.Contains(cats.Items(i).ToString()))
                                                                     Next
                                                                     check(f, "-cbDelExi", "cbClashDetect", "-cbIncLinks", "-cbSubFamilies", "-cbSideTag")
                                                                     ' The origin clicked: the session keeps the origin that an earlier dialog left.
                                                                     PluginSession.Click(PluginSession.Ctl(Of CheckBox)(f, origin))
                                                                     press(f, "cmdOK")
                                                                 End Sub)
                          PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
                          PluginSession.WhenShown("tagViewForm", Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
                          run("tagView")
                      End Sub
        ' The single tag whose first tagged element has the given id.
        Dim tagOf = Function(id As Integer) New FilteredElementCollector(doc).OfClass(GetType(IndependentTag)).Cast(Of IndependentTag)().Single(Function(t) t.GetTaggedLocalElementIds()(0).IntegerValue = id)
        tagView({"Doors"}, "cbMC")
        ' The section's right direction is -x, so a smaller x lies further right in the view; the
        ' door's box ends at x = 8.5, and the head lands just past it, between 8.3 and 8.5.
        Assert.InRange(tagOf(12).TagHeadPosition.X, 8.3, 8.5)
        ' At the height of tag 52, which takes the door's other side.
        Assert.Equal(3.5, tagOf(12).TagHeadPosition.Z, 6)
        ' A plan whose crop box is offset from the model's origin, with 102-1's tag dragged onto 101-1: 101-1's tag steps off it.
        ' Walls tagged from the middle-left origin: wall 5's tag stays at its midpoint.
        doc = PluginSession.Open(model(roomsAndDoors.Concat({"IndependentTag	id=51	cat=OST_MultiCategoryTags	ownerview=20	loc=P 10 0.05 0 0	x.tagged:e=13	x.bbmin:x=9.9 -0.05 0	x.bbmax:x=10.1 0.15 5"}).ToArray()).
                                 Replace("x.crop.min:x=-10 -10 -10	x.crop.max:x=50 30 10", "x.origin:x=30 0 0	x.crop.min:x=-40 -10 -10	x.crop.max:x=20 30 10"))
        ' Doors and walls this time, from the middle-left origin.
        tagView({"Doors", "Walls"}, "cbML")
        ' Door 12 stands at (10,0), where tag 51 of door 13 sits at y = 0.05, so the new head
        ' steps to y = -0.1, at height 3.5.
        Assert.Equal("(10, -0.1, 3.5)", tagOf(12).TagHeadPosition.ToString())
        ' Wall 5 runs from x = 0 to 40, so its midpoint is (20,0,0).
        Assert.Equal("(20, 0, 0)", tagOf(5).TagHeadPosition.ToString())
    End Sub

    ' Two markers of each of two major points, numbered from 7 with their marks out of order.
    Private Shared ReadOnly setoutMarkers As String() = {
        "Family	id=40	name=SetoutPoint	x.familycategory:e=-2100025	x.instparams:s=Mark\t3\t-\t\nSetoutX\t3\t-\t\nSetoutY\t3\t-\t\nSetoutZ\t3\t-\t",
        "FamilySymbol	id=41	name=SetoutPoint	cat=OST_GenericModel	host=40",
        "FamilyInstance	id=42	name=SetoutPoint	cat=OST_GenericModel	type=41	level=2	loc=P 1 1 0 0	p:Mark:s=A7.4	p:SetoutX:s=	p:SetoutY:s=	p:SetoutZ:s=",
        "FamilyInstance	id=43	name=SetoutPoint	cat=OST_GenericModel	type=41	level=2	loc=P 2 1 0 0	p:Mark:s=A7	p:SetoutX:s=	p:SetoutY:s=	p:SetoutZ:s=",
        "FamilyInstance	id=44	name=SetoutPoint	cat=OST_GenericModel	type=41	level=2	loc=P 3 1 0 0	p:Mark:s=A9	p:SetoutX:s=	p:SetoutY:s=	p:SetoutZ:s=",
        "FamilyInstance	id=45	name=SetoutPoint	cat=OST_GenericModel	type=41	level=2	loc=P 4 1 0 0	p:Mark:s=A9.1	p:SetoutX:s=	p:SetoutY:s=	p:SetoutZ:s="}

    ''' <summary>
    ''' The parameter press hides the Shared sub of that name, so the sub is called through the
    ''' class name.
    ''' </summary>
    Private Shared Sub setupPointsForm(press As String, ParamArray boxes() As String)
        PluginSession.WhenShown("setupPointsForm", Sub(f)
                                                      PluginSession.Ctl(Of TextBox)(f, "tbPrefix").Text = "SOP"
                                                      PluginSession.Ctl(Of TextBox)(f, "tbStartNo").Text = "1"
                                                      ' Only the boxes passed are set; the rest keep what
                                                      ' the form shows.
                                                      check(f, boxes)
                                                      AnnotationTests.press(f, press)
                                                  End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
    End Sub

    <Fact>
    Public Sub SetupPointsRenumbersEachMajorPointInTurnWithItsMinorPoints()
        Dim doc = PluginSession.Open(model(setoutMarkers))
        ' Renumbering from SOP1, suffixes off.
        setupPointsForm("cmdRenumber", "-cbSuffix")
        run("setupPoints")
        ' Majors are numbered in mark order, A7 before A9: A7 becomes SOP1 and its minor A7.4
        ' becomes SOP1.1; A9 and A9.1 become SOP2 and SOP2.1.
        Assert.Equal({"SOP1.1", "SOP1", "SOP2", "SOP2.1"}, {42, 43, 44, 45}.Select(Function(i) doc.GetElement(New ElementId(i)).LookupParameter("Mark").AsString()))
        ' Marker 45 stands at x = 4 ft, and 4 × 304.8 = 1219.2 mm, written as 1219.
        Assert.Equal("1219", doc.GetElement(New ElementId(45)).LookupParameter("SetoutX").AsString())
    End Sub

    <Fact>
    Public Sub SetupPointsImportPlacesMarkersAtTheWorkbooksPointsFromTheFirstAsOrigin()
        Dim points = Path.Combine(Path.GetTempPath(), "points-" & Guid.NewGuid().ToString("N") & ".csv")
        ' Millimetres; the second point lies 3048 along x and 304.8 above the first.
        File.WriteAllText(points, "X,Y,Z" & vbCrLf & "1000,2000,0" & vbCrLf & "4048,2000,304.8" & vbCrLf)
        Dim doc = PluginSession.Open(model())
        PluginSession.WhenShown("setupPointsForm", Sub(f)
                                                      PluginSession.Ctl(Of TextBox)(f, "tbImportFile").Text = points
                                                      ' No map file.
                                                      PluginSession.Ctl(Of TextBox)(f, "tbMapFile").Text = ""
                                                      PluginSession.Ctl(Of TextBox)(f, "tbPrefix").Text = "P"
                                                      PluginSession.Ctl(Of TextBox)(f, "tbStartNo").Text = "1"
                                                      ' Project coordinates, the first row as the origin,
                                                      ' no suffix.
                                                      check(f, "rbProj", "cbFirstAsOrigin", "-cbSuffix")
                                                      press(f, "cmdImport")
                                                  End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        run("setupPoints")
        ' Ordered by id, the order of placing.
        Dim placed = New FilteredElementCollector(doc).OfClass(GetType(FamilyInstance)).Cast(Of FamilyInstance)().OrderBy(Function(m) m.Id.IntegerValue).ToList()
        Assert.Equal({"P1", "P2"}, placed.Select(Function(m) m.LookupParameter("Mark").AsString()))
        ' Relative to the first row, (4048 − 1000, 0, 304.8) mm = (3048, 0, 304.8) mm, which is
        ' (10, 0, 1) ft at 304.8 mm per foot.
        Assert.True(DirectCast(placed(1).Location, LocationPoint).Point.IsAlmostEqualTo(New XYZ(10, 0, 1)))
    End Sub
End Class
