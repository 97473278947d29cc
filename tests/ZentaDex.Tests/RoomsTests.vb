''' <summary>
''' The rooms and numbers commands, run as their ribbon buttons run them on the sample model (rooms 101 Office and 102
''' Meeting on Level 1, 201 Store on Level 2; door 101-1 (id 12) opens into 101, door 102-1 (id 13) from 101 into 102).
''' </summary>
Public Class RoomsTests

    ' The sample model with the elements of these ids selected (none of its own) and the lines given added.
    Private Shared Function model(selected As Integer(), ParamArray extra() As String) As String
        Dim lines = File.ReadAllLines(Path.Combine(Path.GetDirectoryName(GetType(RoomsTests).Assembly.Location), "sample.model")).
            Select(Function(l) l.Replace(vbTab & "sel=1", "")).Concat(extra).ToArray()
        For i = 0 To lines.Length - 1
            Dim id = lines(i).Split(ControlChars.Tab).FirstOrDefault(Function(f) f.StartsWith("id="))
            If id IsNot Nothing AndAlso selected.Contains(CInt(id.Substring(3))) Then lines(i) &= vbTab & "sel=1"
        Next
        Return String.Join(vbLf, lines)
    End Function

    Private Shared Function par(doc As Document, id As Integer, name As String) As String
        Return doc.GetElement(New ElementId(id)).LookupParameter(name).AsString()
    End Function

    ' A button pressed as a user presses it: it takes the focus, which the commands read to know which was pressed.
    Private Shared Sub press(f As Form, name As String)
        Dim b = PluginSession.Ctl(Of Button)(f, name)
        f.ActiveControl = b
        b.PerformClick()
    End Sub

    Private Shared Sub ok(f As Form)
        press(f, "cmdOK")
    End Sub

    ' A list's row that holds this value, picked as a user clicks it, then its button. Mono closes a dialog before its
    ' button's click runs (where the list reads the pick): the click runs first, as under Windows.
    Private Shared Sub choose(f As Form, value As String)
        Dim grid = PluginSession.Ctl(Of DataGridView)(f, "DataGridView")
        grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) r.Cells.Cast(Of DataGridViewCell)().Any(Function(c) CStr(c.Value) = value)).Cells(0)
        Dim b = PluginSession.Ctl(Of Button)(f, "cmdOK")
        b.DialogResult = DialogResult.None
        press(f, "cmdOK")
        f.DialogResult = DialogResult.OK
    End Sub

    ' The numbering row of the doors, windows and elevations dialog, cell by cell in its column order.
    Private Shared Sub numberRow(f As Form, ParamArray cells() As String)
        Dim grid = PluginSession.Ctl(Of DataGridView)(f, "dgDoor")
        Dim row = grid.Rows(0)
        For i = 0 To cells.Length - 1
            row.Cells(i).Value = cells(i)
        Next
    End Sub

    <Fact>
    Public Sub BatchRenumberMovesTheChosenRoomsOnAndTheirDoors()
        Dim doc = PluginSession.Open()
        PluginSession.WhenShown("RenumRoomsBatchForm", Sub(f)
                                                           Dim lb = PluginSession.Ctl(Of ListBox)(f, "lbRms")
                                                           lb.SetSelected(0, True)
                                                           lb.SetSelected(1, True)
                                                           PluginSession.Ctl(Of TextBox)(f, "tbInc").Text = "1"
                                                           PluginSession.Ctl(Of CheckBox)(f, "cbDoors").Checked = True
                                                           press(f, "cmdProcess")
                                                       End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumRoomsBatch"))
        Assert.Equal({"102", "103", "201"}, {14, 15, 16}.Select(Function(i) par(doc, i, "Number")))
        Assert.Equal({"102-1", "103-1"}, {12, 13}.Select(Function(i) par(doc, i, "Mark")))
    End Sub

    ' The increment left empty: the review lists each room as not renumbered, and the command ends with the rooms as they were.
    <Fact>
    Public Sub BatchRenumberWithAnEmptyIncrementMovesNoRoom()
        Dim doc = PluginSession.Open()
        PluginSession.WhenShown("RenumRoomsBatchForm", Sub(f)
                                                           PluginSession.Ctl(Of ListBox)(f, "lbRms").SetSelected(0, True)
                                                           PluginSession.Ctl(Of TextBox)(f, "tbInc").Text = ""
                                                           press(f, "cmdProcess")
                                                       End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumRoomsBatch"))
        Assert.Equal({"101", "102", "201"}, {14, 15, 16}.Select(Function(i) par(doc, i, "Number")))
    End Sub

    <Fact>
    Public Sub BatchRenumberAnythingMovesTheChosenValuesOfThePickedCategory()
        ' Door 31's number 1 also stands after its dash: only the first is moved.
        Dim doc = PluginSession.Open(model({12}, "FamilyInstance	id=31	name=0915 x 2134mm	cat=OST_Doors	type=11	level=2	loc=P 30 5 0 0	p.ALL_MODEL_MARK@Mark:s=1-1"))
        PluginSession.WhenShown("distRenumAllBatchForm", Sub(f)
                                                             PluginSession.Ctl(Of DataGridView)(f, "dgNos").SelectAll()
                                                             PluginSession.Ctl(Of TextBox)(f, "tbInc").Text = "2"
                                                             press(f, "cmdProcess")
                                                         End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumAllBatch"))
        Assert.Equal({"103-1", "104-1", "3-1"}, {12, 13, 31}.Select(Function(i) par(doc, i, "Mark")))
    End Sub

    <Fact>
    Public Sub BatchRenumberAnythingWithAnEmptyIncrementMovesNoValue()
        Dim doc = PluginSession.Open(model({12}))
        PluginSession.WhenShown("distRenumAllBatchForm", Sub(f)
                                                             PluginSession.Ctl(Of DataGridView)(f, "dgNos").SelectAll()
                                                             PluginSession.Ctl(Of TextBox)(f, "tbInc").Text = ""
                                                             press(f, "cmdProcess")
                                                         End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumAllBatch"))
        Assert.Equal({"101-1", "102-1"}, {12, 13}.Select(Function(i) par(doc, i, "Mark")))
    End Sub

    <Fact>
    Public Sub RenumberDoorsNumbersThePickedDoorsAfterThePickedRoom()
        Dim doc = PluginSession.Open(model({12, 13, 14}))
        PluginSession.WhenShown("RenumDoorsForm", Sub(f)
                                                      numberRow(f, "D", "", "-", "Numeric", "")
                                                      press(f, "cmdRenum")
                                                  End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumDoorWinaDoor"))
        Assert.Equal({"D101-1", "D101-2"}, {12, 13}.Select(Function(i) par(doc, i, "Mark")))
    End Sub

    <Fact>
    Public Sub RenumberWindowsNumbersThePickedWindowsAfterThePickedRoom()
        Dim doc = PluginSession.Open(model({15, 31},
            "FamilySymbol	id=30	name=1200 x 1500mm	cat=OST_Windows",
            "FamilyInstance	id=31	name=1200 x 1500mm	cat=OST_Windows	type=30	level=2	host=6	loc=P 40 10 0 0	p.ALL_MODEL_MARK@Mark:s=W1"))
        PluginSession.WhenShown("RenumDoorsForm", Sub(f)
                                                      numberRow(f, "W", "", ".", "AlphaUpper", "")
                                                      press(f, "cmdRenum")
                                                  End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumDoorWinaWindows"))
        Assert.Equal("W102.A", par(doc, 31, "Mark"))
    End Sub

    <Fact>
    Public Sub RenumberElevationsNamesThePickedViewsAfterThePickedRoom()
        Dim doc = PluginSession.Open(model({14, 30},
            "ViewSection	id=30	name=Elevation 1	cat=OST_Views	x.viewtype:s=Elevation"))
        PluginSession.WhenShown("RenumDoorsForm", Sub(f)
                                                      numberRow(f, "", "", " - Elevation ", "Numeric", "")
                                                      press(f, "cmdRenum")
                                                  End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumDoorWinaElev"))
        Assert.Equal("101 - Elevation 1", doc.GetElement(New ElementId(30)).Name)
    End Sub

    <Fact>
    Public Sub RenumberAnythingWritesTheNumbersIntoThePickedElementsInTurn()
        Dim doc = PluginSession.Open(model({13, 12}))
        PluginSession.WhenShown("RenumRoomsform", Sub(f)
                                                      PluginSession.Ctl(Of TextBox)(f, "tbParameter").Text = "Mark"
                                                      PluginSession.Ctl(Of TextBox)(f, "tbPrefix").Text = "DR"
                                                      PluginSession.Ctl(Of TextBox)(f, "tbStart").Text = "5"
                                                      PluginSession.Ctl(Of TextBox)(f, "tbSuf").Text = ""
                                                      PluginSession.Ctl(Of RadioButton)(f, "rbSig3").Checked = True
                                                      press(f, "cmdModify")
                                                  End Sub)
        PluginSession.WhenShown("RenumRoomsform", Sub(f) press(f, "cmdCancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumberEverything"))
        Assert.Equal({"DR005", "DR006"}, {12, 13}.Select(Function(i) par(doc, i, "Mark")))
    End Sub

    <Fact>
    Public Sub AddRoomsCreatesTheListedRoomsInTheNewConstructionPhase()
        Dim doc = PluginSession.Open()
        Dim list = Path.Combine(Path.GetTempPath(), "rooms-" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllText(list, "Name,Count,Number" & vbCrLf & "Kitchen,2,301" & vbCrLf & "Store,1,201" & vbCrLf)
        PluginSession.WhenShown("AddRoomsForm", Sub(f)
                                                    PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = list
                                                    press(f, "cmdCreate")
                                                End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.AddRooms"))
        Dim made = New FilteredElementCollector(doc).OfCategory(BuiltInCategory.OST_Rooms).Skip(3).Cast(Of Architecture.Room)().ToList()
        Assert.Equal({"Kitchen", "Kitchen", "Store"}, made.Select(Function(r) r.Name))
        ' A number that another room holds is not given again.
        Assert.Equal("301", made(0).Number)
        Assert.DoesNotContain(made.Skip(1), Function(r) r.Number = "301" OrElse r.Number = "201")
        Assert.All(made, Sub(r) Assert.Equal(1, r.get_Parameter(BuiltInParameter.ROOM_PHASE_ID).AsElementId().IntegerValue))
    End Sub

    <Fact>
    Public Sub DoorMirrorMarksMirroredDoorsAndTheRoomEachOpensInto()
        Dim doc = PluginSession.Open(model({},
            "FamilyInstance	id=30	name=0915 x 2134mm	cat=OST_Doors	type=11	level=2	loc=P 60 10 0 0	x.toroom:e=15	x.mirrored:b=1",
            "FamilyInstance	id=31	name=0915 x 2134mm	cat=OST_Doors	type=11	level=2	loc=P 60 30 0 0"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.doorMirror"))
        Assert.Equal({0, 1, 0}, {12, 30, 31}.Select(Function(i) doc.GetElement(New ElementId(i)).LookupParameter("Mirrored_ZentaDex").AsInteger()))
        ' Outside every room a door opens into its To room, else into none.
        Assert.Equal({"101", "102", "No associated room"}, {12, 30, 31}.Select(Function(i) par(doc, i, "DoorOpensInto_ZentaDex")))
    End Sub

    <Fact>
    Public Sub WindowDirectionWritesTheCompassFacingOfWindowsAndExteriorWalls()
        Dim doc = PluginSession.Open(model({},
            "FamilySymbol	id=30	name=1200 x 1500mm	cat=OST_Windows",
            "FamilyInstance	id=31	name=1200 x 1500mm	cat=OST_Windows	type=30	level=2	host=7	loc=P 10 20 0 0",
            "FamilyInstance	id=32	name=1200 x 1500mm	cat=OST_Windows	type=30	level=2	host=8	loc=P 0 10 0 1.5707963267949",
            "WallType	id=33	name=Interior - 100mm	cat=OST_Walls	p.FUNCTION_PARAM@Function:i=0	p.WALL_ATTR_WIDTH_PARAM@Width:d=0.3",
            "Wall	id=34	name=Interior - 100mm	cat=OST_Walls	type=33	level=2	loc=C Line 10 0 0 10 20 0	p:Unconnected Height:d=10"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.windowDirection"))
        ' The outer walls of the sample (of an exterior type) face south, east, north and west.
        Assert.Equal({"N", "W", "S", "E", "N", "W", Nothing}, {31, 32, 5, 6, 7, 8, 34}.Select(Function(i) doc.GetElement(New ElementId(i)).LookupParameter("WallWindowOrientation_ZentaDex")?.AsString()))
    End Sub
    ' A room 10 feet high, as the sample's, south of the office.
    Private Const lab As String = "Architecture.Room	id=30	cat=OST_Rooms	level=2	loc=P 5 -5 0 0	x.boundary:s=Line 0 -10 0 10 -10 0;Line 10 -10 0 10 0 0;Line 10 0 0 0 0 0;Line 0 0 0 0 -10 0	p.ROOM_NUMBER@Number:s=301	p.ROOM_NAME@Name:s=Lab	p.ROOM_PHASE@Phase:e=1	p.ROOM_UPPER_OFFSET@Limit Offset:d=10"

    ' The Room Data dialog with the room of this number picked in its grid, a button of one of its tabs pressed as a user would (the
    ' tab shown first), the log read and closed and the dialog closed by its close box when it comes back (which ends the command);
    ' the log's rows are returned.
    Private Shared Function roomDataRun(number As String, button As String, fill As Action(Of Form)) As List(Of String)
        Dim log As New List(Of String)
        PluginSession.WhenShown("RoomDataForm", Sub(f)
                                                    ' Clicked: the row becomes the grid's current one, which Mono keeps selected as it closes.
                                                    Dim g = PluginSession.Ctl(Of DataGridView)(f, "dgv")
                                                    g.CurrentCell = g.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(1).Value) = number).Cells(1)
                                                    fill(f)
                                                    Dim b = PluginSession.Ctl(Of Button)(f, button)
                                                    DirectCast(b.Parent.Parent, TabControl).SelectedTab = DirectCast(b.Parent, TabPage)
                                                    press(f, button)
                                                End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                        log.AddRange(PluginSession.Ctl(Of DataGridView)(f, "DataGridView").Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                                                            Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))))
                                                        ok(f)
                                                    End Sub)
        PluginSession.WhenShown("RoomDataForm", Sub(f) f.Close())
        PluginSession.Run("ZentaDex.roomData")
        Return log
    End Function

    ' Create Views with plans alone (independent ones), named from the room, and no template sheet.
    Private Shared Sub plansOnly(f As Form)
        For Each c In {"cbElev", "cb3D", "cbSchedule", "cbSheet", "cbRCPs", "cbKeyPlan", "cbShapeCrop", "cbDependent", "cb3DWallsVis"}
            PluginSession.Ctl(Of CheckBox)(f, c).Checked = False
        Next
        PluginSession.Ctl(Of ComboBox)(f, "lbSheetTemplate").Text = "<None>"
        PluginSession.Ctl(Of CheckBox)(f, "cbPlans").Checked = True
        PluginSession.Ctl(Of TextBox)(f, "tbPlanName").Text = "<Number>-<Name>-Plan"
        PluginSession.Ctl(Of TextBox)(f, "tbPlanOffset").Text = "304.8"
    End Sub

    ' Plans, elevations (with the level-of-heights marker and the grid chosen from its list, which loads it) and 3D views on a sheet
    ' named with its views.
    Private Shared Sub allViews(f As Form)
        plansOnly(f)
        For Each c In {"cbElev", "cb3D", "cbSheet", "cbLOH", "cbShtNameInc"}
            PluginSession.Ctl(Of CheckBox)(f, c).Checked = True
        Next
        PluginSession.Ctl(Of TextBox)(f, "tbSheetName").Text = "<Number>-<Name>"
        Dim grids = PluginSession.Ctl(Of ComboBox)(f, "lbGridFam")
        PluginSession.Click(grids)
        grids.SelectedItem = "Grid_ZentaDex"
    End Sub

    ' The model's views by name.
    Private Shared Function viewsByName(doc As Document) As Dictionary(Of String, Autodesk.Revit.DB.View)
        Return New FilteredElementCollector(doc).OfClass(GetType(Autodesk.Revit.DB.View)).Cast(Of Autodesk.Revit.DB.View)().ToDictionary(Function(v) v.Name)
    End Function

    <Fact>
    Public Sub RoomDataMakesThePlanElevations3DAndSheetOfEachChosenRoom()
        Dim doc = PluginSession.Open(model({}, lab))
        roomDataRun("301", "cmdViewCreate", AddressOf allViews)
        Dim views = viewsByName(doc)
        Dim plan = views("301-Lab-Plan")
        ' The room's box and the offset (304.8 mm) around it.
        Dim box = plan.CropBox
        Assert.True(plan.CropBoxActive)
        Assert.Equal({-1.0, -11, 11, 1}, {box.Min.X, box.Min.Y, box.Max.X, box.Max.Y}.Select(Function(x) Math.Round(x, 6)))
        ' The south elevation goes on the sheet as its callout, with the level-of-heights marker and the grid along the wall, at the
        ' room's floor.
        Dim marks = New FilteredElementCollector(doc).OfClass(GetType(FamilyInstance)).Where(Function(e) e.OwnerViewId = views("301-Lab-Elevation-A-Callout").Id).ToList()
        Assert.Equal({"Grid_ZentaDex", "loh_ZentaDex"}, marks.Select(Function(e) e.Name).OrderBy(Function(n) n))
        Assert.Equal(10.0, marks.Single(Function(e) e.Name = "Grid_ZentaDex").LookupParameter("Length").AsDouble(), 6)
        Assert.All(marks, Sub(e) Assert.Equal(0.0, DirectCast(e.Location, LocationPoint).Point.Z, 6))
        Dim sbox = DirectCast(views("301-Lab-3D"), View3D).GetSectionBox()
        Assert.Equal({0.0, -10, 10.5, 0.5}, {sbox.Min.X, sbox.Min.Y, sbox.Max.X, sbox.Max.Y}.Select(Function(x) Math.Round(x, 6)))
        ' On the sheet, named with its views' types, the elevations stand round the plan (north above, east and west turned beside it,
        ' south below), the 3D view under them.
        Dim vps = New FilteredElementCollector(doc, views("301-Lab - Floor Plan, Building Elevation, 3D View").Id).OfClass(GetType(Viewport)).Cast(Of Viewport)().ToDictionary(Function(v) doc.GetElement(v.ViewId).Name)
        Dim at = Function(n As String) vps("301-Lab-" & n).GetBoxCenter()
        Assert.Equal(6, vps.Count)
        Assert.True(at("Elevation-C").Y > at("Plan").Y AndAlso at("Elevation-A-Callout").Y < at("Plan").Y AndAlso at("Elevation-B").X > at("Plan").X AndAlso at("Elevation-D").X < at("Plan").X)
        Assert.Equal({ViewportRotation.Clockwise, ViewportRotation.Counterclockwise}, {vps("301-Lab-Elevation-B").Rotation, vps("301-Lab-Elevation-D").Rotation})
        Assert.True(at("3D").Y < at("Elevation-A-Callout").Y)
        ' The dialog's defaults (as a user sees them who has not run it yet) on the sample's 101 and 102: each gets a plan cropped to
        ' the room and the offset, a ceiling plan, elevations and a 3D view on a sheet of its own. A sheet that gets no views (201's,
        ' no view kind ticked) keeps its plain name.
        DeleteSetting("ZentaDex", "RoomData")
        doc = PluginSession.Open(model({}))
        roomDataRun("101", "cmdViewCreate", Sub(f) PluginSession.Ctl(Of DataGridView)(f, "dgv").Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(1).Value) = "102").Selected = True)
        roomDataRun("201", "cmdViewCreate", Sub(f)
                                                plansOnly(f)
                                                PluginSession.Ctl(Of CheckBox)(f, "cbPlans").Checked = False
                                                PluginSession.Ctl(Of CheckBox)(f, "cbSheet").Checked = True
                                            End Sub)
        views = viewsByName(doc)
        Assert.Equal({-1.0, -1, 21, 21, 19, -1, 41, 21}, {"101-Office", "102-Meeting"}.SelectMany(Function(r) {views(r & "-Plan").CropBox.Min, views(r & "-Plan").CropBox.Max}).SelectMany(Function(c) {Math.Round(c.X, 6), Math.Round(c.Y, 6)}))
        For Each r In {"101-Office", "102-Meeting"}
            Assert.Equal({"3D", "Elevation-A-Callout", "Elevation-B", "Elevation-C", "Elevation-D", "Plan", "RCP"}, New FilteredElementCollector(doc, views(r & " - Floor Plan, Ceiling Plan, Building Elevation, 3D View").Id).
                OfClass(GetType(Viewport)).Select(Function(v) doc.GetElement(DirectCast(v, Viewport).ViewId).Name.Substring(r.Length + 1)).OrderBy(Function(n) n, StringComparer.Ordinal))
        Next
        Assert.Equal({"201-Store"}, views.Keys.Where(Function(n) n.StartsWith("201-")))
    End Sub

    ' Create Views with the plan auto-tagged for doors: the office's door (into it) gets a tag in its plan.
    <Fact>
    Public Sub RoomDataTagsTheDoorsOfTheRoomInItsPlan()
        Dim doc = PluginSession.Open(model({}))
        roomDataRun("101", "cmdViewCreate", Sub(f)
                                                plansOnly(f)
                                                PluginSession.Ctl(Of ListBox)(f, "lbTagCatsPlanString").Items.Add("Doors")
                                                PluginSession.Ctl(Of CheckBox)(f, "cbAutoTagPlan").Checked = True
                                            End Sub)
        Dim plan = viewsByName(doc)("101-Office-Plan")
        Assert.Equal({12}, New FilteredElementCollector(doc, plan.Id).OfClass(GetType(IndependentTag)).Cast(Of IndependentTag)().
            SelectMany(Function(t) t.GetTaggedLocalElementIds()).Select(Function(i) i.IntegerValue).OrderBy(Function(i) i))
    End Sub

    ' Create Views' tag options as a user opens them (its Auto Tag box right-clicked), the option named clicked (if any) and
    ' the dialog closed: what the form then holds in the setting's box.
    Private Shared Function tagOptions(autoTag As String, click As String, box As String) As String
        PluginSession.Open(model({}))
        Dim value As String = Nothing
        ' Clicked once this driver is done, so that the options dialog it shows is driven too.
        PluginSession.WhenShown("RoomDataForm", Sub(f) f.BeginInvoke(Sub()
                                                                         GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
                                                                             Invoke(PluginSession.Ctl(Of CheckBox)(f, autoTag), {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
                                                                         value = PluginSession.Ctl(Of TextBox)(f, box).Text
                                                                         f.Close()
                                                                     End Sub))
        PluginSession.WhenShown("tagViewForm", Sub(f)
                                                   If click IsNot Nothing Then PluginSession.Click(PluginSession.Ctl(Of CheckBox)(f, click))
                                                   f.Close()
                                               End Sub)
        PluginSession.Run("ZentaDex.roomData")
        Return value
    End Function

    ' The plan's middle-centre origin (the one it offers) clicked: the plan's settings take that origin (5), and keep it when
    ' the options are opened again and closed as shown.
    <Fact>
    Public Sub RoomDataPlanTagOptionsKeepTheChosenOrigin()
        Assert.Equal("5", tagOptions("cbAutoTagPlan", "cbMC", "tbTagOriginPlan"))
        Assert.Equal("5", tagOptions("cbAutoTagPlan", Nothing, "tbTagOriginPlan"))
    End Sub

    ' The elevations' options closed as shown (Free, the rotation it keeps from before): the elevations' settings keep it (2).
    <Fact>
    Public Sub RoomDataElevationTagOptionsKeepTheShownRotation()
        Assert.Equal("2", tagOptions("cbAutoTagElev", Nothing, "tbTagRotationElev"))
    End Sub

    ' The lab with other outlines: 10 x 16 feet, its long side north–south, and an L (30 x 24 without its north-east 15 x 12).
    Private Shared ReadOnly northSouth As String = lab.Replace("-10 0", "-16 0")
    Private Shared ReadOnly lShaped As String = lab.Replace("Line 0 -10 0 10 -10 0;Line 10 -10 0 10 0 0;Line 10 0 0 0 0 0;Line 0 0 0 0 -10 0",
        "Line 0 -24 0 30 -24 0;Line 30 -24 0 30 -12 0;Line 30 -12 0 15 -12 0;Line 15 -12 0 15 0 0;Line 15 0 0 0 0 0;Line 0 0 0 0 -24 0")

    ' Each viewport of the sheet lies within its title block and over no other one (they may touch).
    Private Shared Sub assertLaidOut(doc As Document, sheet As Autodesk.Revit.DB.View)
        Dim tb = New FilteredElementCollector(doc, sheet.Id).OfCategory(BuiltInCategory.OST_TitleBlocks).First().BoundingBox(sheet)
        Dim boxes = New FilteredElementCollector(doc, sheet.Id).OfClass(GetType(Viewport)).Cast(Of Viewport)().Select(Function(v) v.GetBoxOutline()).ToList()
        Assert.All(boxes, Sub(b) Assert.True(New Outline(tb.Min, tb.Max).Contains(b.MinimumPoint, 0.000001) AndAlso New Outline(tb.Min, tb.Max).Contains(b.MaximumPoint, 0.000001)))
        Assert.All(boxes, Sub(a) Assert.Single(boxes, Function(b) Math.Min(a.MaximumPoint.X, b.MaximumPoint.X) - Math.Max(a.MinimumPoint.X, b.MinimumPoint.X) > 0.000001 AndAlso
                                                                  Math.Min(a.MaximumPoint.Y, b.MaximumPoint.Y) - Math.Max(a.MinimumPoint.Y, b.MinimumPoint.Y) > 0.000001))
    End Sub

    ' Beside a schedule template, a plan template, as most models hold: the dialog opens and offers the schedule template alone.
    <Fact>
    Public Sub RoomDataOffersTheScheduleTemplatesOnly()
        PluginSession.Open(model({}, "ViewPlan	id=30	name=Plan Template	cat=OST_Views	type=17	x.viewtype:s=FloorPlan	x.template:b=1",
                                 "ViewSchedule	id=31	name=Room Schedule Template	cat=OST_Views	x.viewtype:s=Schedule	x.category:s=OST_Rooms	x.template:b=1"))
        Dim offered As String() = Nothing
        PluginSession.WhenShown("RoomDataForm", Sub(f)
                                                    offered = PluginSession.Ctl(Of CheckedListBox)(f, "clbSchedTemplate").Items.Cast(Of Object)().Select(Function(i) i.ToString()).ToArray()
                                                    f.Close()
                                                End Sub)
        PluginSession.Run("ZentaDex.roomData")
        Assert.Equal({"Room Schedule Template"}, offered)
    End Sub

    <Fact>
    Public Sub RoomDataTurnsTheSheetToANorthSouthRoomAndPutsTheMarkersOfAnLShapedRoomInIt()
        Dim doc = PluginSession.Open(model({}, northSouth))
        roomDataRun("301", "cmdViewCreate", AddressOf allViews)
        Dim views = viewsByName(doc)
        ' The sheet is turned to the room: the east elevation goes below the plan, the only one that takes a callout, the south
        ' and north ones beside it, turned.
        Assert.Equal({"301-Lab-Elevation-B-Callout"}, views.Keys.Where(Function(n) n.EndsWith("-Callout")))
        Dim vps = New FilteredElementCollector(doc, views("301-Lab - Floor Plan, Building Elevation, 3D View").Id).OfClass(GetType(Viewport)).Cast(Of Viewport)().ToDictionary(Function(v) doc.GetElement(v.ViewId).Name)
        Assert.Equal({ViewportRotation.Counterclockwise, ViewportRotation.Clockwise}, {vps("301-Lab-Elevation-A").Rotation, vps("301-Lab-Elevation-C").Rotation})
        assertLaidOut(doc, views("301-Lab - Floor Plan, Building Elevation, 3D View"))
        ' The 3D view's box holds the whole room, grown on the lab's sides.
        Dim sbox = DirectCast(views("301-Lab-3D"), View3D).GetSectionBox()
        Dim corners = {sbox.Min, sbox.Max}.Select(Function(p) sbox.Transform.OfPoint(p)).ToList()
        Assert.Equal({0.0, -16, 10.5, 0.5}, {corners.Min(Function(p) p.X), corners.Min(Function(p) p.Y), corners.Max(Function(p) p.X), corners.Max(Function(p) p.Y)}.Select(Function(x) Math.Round(x, 6)))
        ' Each elevation marker of the L-shaped room stands in the room; its sheet is laid out as the lab's (the north elevation
        ' beyond the outer north wall, not over the west arm).
        doc = PluginSession.Open(model({}, lShaped))
        roomDataRun("301", "cmdViewCreate", AddressOf allViews)
        Dim room = DirectCast(doc.GetElement(New ElementId(30)), Architecture.Room)
        Dim markers = New FilteredElementCollector(doc).OfClass(GetType(ElevationMarker)).Select(Function(m) DirectCast(m.Location, LocationPoint).Point).ToList()
        Assert.Equal(4, markers.Count)
        Assert.All(markers, Sub(p) Assert.True(room.IsPointInRoom(p.Add(XYZ.BasisZ)), p.ToString()))
        assertLaidOut(doc, New FilteredElementCollector(doc).OfClass(GetType(ViewSheet)).Cast(Of ViewSheet)().Single(Function(s) s.Name.StartsWith("301-Lab")))
    End Sub


    ' Walls visible, dependent views, titles on sheet and a template sheet: the 3D box takes the walls on its near sides too, the
    ' plan is a dependent of the level's plan, the views on the sheet have their titles (the dialog's "<Name>-Plan" and
    ' "<Name>-Elevation"), the sheet is named without its views when asked, and a second room's sheet (the dialog offers sheets
    ' named as templates) lays out that room's views as the first one's.
    <Fact>
    Public Sub RoomDataTakesTheViewAndSheetSettingsOfTheDialog()
        Dim kiln = "Architecture.Room	id=29	cat=OST_Rooms	level=2	loc=P 25 -5 0 0	x.boundary:s=Line 20 -10 0 30 -10 0;Line 30 -10 0 30 0 0;Line 30 0 0 20 0 0;Line 20 0 0 20 -10 0	p.ROOM_NUMBER@Number:s=302	p.ROOM_NAME@Name:s=Kiln	p.ROOM_PHASE@Phase:e=1	p.ROOM_UPPER_OFFSET@Limit Offset:d=10"
        Dim doc = PluginSession.Open(model({}, lab, kiln))
        roomDataRun("301", "cmdViewCreate", Sub(f)
                                                allViews(f)
                                                For Each c In {"cbDependent", "cb3DWallsVis"}
                                                    PluginSession.Ctl(Of CheckBox)(f, c).Checked = True
                                                Next
                                                PluginSession.Ctl(Of CheckBox)(f, "cbShtNameInc").Checked = False
                                                PluginSession.Ctl(Of TextBox)(f, "tbSheetName").Text = "<Number>-<Name> Template"
                                            End Sub)
        Dim views = Function() viewsByName(doc)
        Dim sbox = DirectCast(views()("301-Lab-3D"), View3D).GetSectionBox()
        Assert.Equal({-0.5, -10.5, 10.5, 0.5}, {sbox.Min.X, sbox.Min.Y, sbox.Max.X, sbox.Max.Y}.Select(Function(x) Math.Round(x, 6)))
        Assert.Equal(20, views()("301-Lab-Plan").GetPrimaryViewId().IntegerValue)
        Assert.Equal({"Lab-Plan", "Lab-Elevation"}, {"301-Lab-Plan", "301-Lab-Elevation-A-Callout"}.Select(Function(n) views()(n).Parameter(BuiltInParameter.VIEW_DESCRIPTION).AsString()))
        ' On the template the user moves the 3D view up beside the north elevation; Rescan lists the sheet among the templates.
        Dim template = New FilteredElementCollector(doc, views()("301-Lab Template").Id).OfClass(GetType(Viewport)).Cast(Of Viewport)().ToDictionary(Function(v) doc.GetElement(v.ViewId).Name)
        Using t As New Transaction(doc, "move")
            t.Start()
            template("301-Lab-3D").SetBoxCenter(template("301-Lab-Elevation-C").GetBoxCenter().Add(New XYZ(0.5, 0, 0)))
            t.Commit()
        End Using
        PluginSession.WhenShown("RoomDataForm", Sub(f) press(f, "cmdUpd"))
        roomDataRun("302", "cmdViewCreate", Sub(f)
                                                allViews(f)
                                                PluginSession.Ctl(Of ComboBox)(f, "lbSheetTemplate").SelectedItem = "301-Lab Template"
                                            End Sub)
        ' The kiln's views in the template's rows: the north elevation and the 3D view, then the west elevation, the plan and the east
        ' one, then the south elevation's callout.
        Dim vps = New FilteredElementCollector(doc, views()("302-Kiln").Id).OfClass(GetType(Viewport)).Cast(Of Viewport)().ToDictionary(Function(v) doc.GetElement(v.ViewId).Name)
        Dim at = Function(n As String) vps("302-Kiln-" & n).GetBoxCenter()
        Assert.Equal(6, vps.Count)
        Assert.True(at("Elevation-C").Y > at("Plan").Y AndAlso at("3D").Y > at("Plan").Y AndAlso at("3D").X > at("Elevation-C").X AndAlso
                    at("Elevation-D").X < at("Plan").X AndAlso at("Plan").X < at("Elevation-B").X AndAlso at("Elevation-A-Callout").Y < at("Plan").Y)
    End Sub

    ' A room 16 by 10 feet turned 30°, on Level 2 (which has no plan yet): its plan is turned to it, its long walls running
    ' across the plan, and cropped to it and the offset (1 foot) in that frame. With walls visible the 3D box of it, as of the
    ' north–south room, is the room grown by the offset (0.5 foot) on every side in the box's own frame (11 x 17 feet).
    <Fact>
    Public Sub RoomDataTurnsThePlanToATurnedRoom()
        Dim doc As Document = Nothing
        For Each rm In {northSouth, lab.Replace("level=2" & vbTab & "loc=P 5 -5 0 0", "level=3" & vbTab & "loc=P 4.4 -21.7 10 0").Replace(
            "Line 0 -10 0 10 -10 0;Line 10 -10 0 10 0 0;Line 10 0 0 0 0 0;Line 0 0 0 0 -10 0",
            "Line 0 -30 10 13.856406461 -22 10;Line 13.856406461 -22 10 8.856406461 -13.339745962 10;Line 8.856406461 -13.339745962 10 -5 -21.339745962 10;Line -5 -21.339745962 10 0 -30 10")}
            doc = PluginSession.Open(model({}, rm))
            roomDataRun("301", "cmdViewCreate", Sub(f)
                                                    plansOnly(f)
                                                    For Each c In {"cb3D", "cb3DWallsVis"} : PluginSession.Ctl(Of CheckBox)(f, c).Checked = True : Next
                                                End Sub)
            Dim sbox = New FilteredElementCollector(doc).OfClass(GetType(View3D)).Cast(Of View3D)().Single(Function(v) v.Name = "301-Lab-3D").GetSectionBox()
            Dim pts = DirectCast(doc.GetElement(New ElementId(30)), Architecture.Room).GetBoundarySegments(New SpatialElementBoundaryOptions)(0).Select(Function(s) sbox.Transform.Inverse.OfPoint(s.GetCurve().GetEndPoint(0))).ToList()
            Assert.Equal({pts.Min(Function(p) p.X) - 0.5, pts.Min(Function(p) p.Y) - 0.5, pts.Max(Function(p) p.X) + 0.5, pts.Max(Function(p) p.Y) + 0.5, 187}.Select(Function(x) Math.Round(x, 6)),
                         {sbox.Min.X, sbox.Min.Y, sbox.Max.X, sbox.Max.Y, (sbox.Max.X - sbox.Min.X) * (sbox.Max.Y - sbox.Min.Y)}.Select(Function(x) Math.Round(x, 6)))
        Next
        Dim box = New FilteredElementCollector(doc).OfClass(GetType(ViewPlan)).Cast(Of ViewPlan)().Single(Function(v) v.Name = "301-Lab-Plan").CropBox
        Assert.Equal({0.866025, 0.5}, {box.Transform.BasisX.X, box.Transform.BasisX.Y}.Select(Function(c) Math.Round(c, 6)))
        Assert.Equal({18.0, 12}, {box.Max.X - box.Min.X, box.Max.Y - box.Min.Y}.Select(Function(c) Math.Round(c, 6)))
    End Sub

    ' A view name or sheet number that is taken already is kept: the new plan and sheet keep what they were made with, and each
    ' clash is logged.
    <Fact>
    Public Sub RoomDataKeepsTheViewThatHasTheNameAlready()
        Dim doc = PluginSession.Open(model({}, lab, "ViewPlan	id=40	name=301-Lab-Plan	cat=OST_Views	type=17	level=2	x.viewtype:s=FloorPlan",
                                           "ViewSheet	id=46	name=Old	cat=OST_Sheets	x.viewtype:s=DrawingSheet	p.SHEET_NUMBER@Sheet Number:s=A700.00"))
        Dim log = roomDataRun("301", "cmdViewCreate", Sub(f)
                                                          plansOnly(f)
                                                          PluginSession.Ctl(Of CheckBox)(f, "cbSheet").Checked = True
                                                      End Sub)
        Assert.Contains(log, Function(l) l.StartsWith("301 Lab|301-Lab-Plan|Name in use, kept "))
        Assert.Contains(log, Function(l) l.StartsWith("301 Lab|A700.00|Sheet number in use, kept "))
        Assert.Equal({40}, New FilteredElementCollector(doc).OfClass(GetType(ViewPlan)).Where(Function(v) v.Name = "301-Lab-Plan").Select(Function(v) v.Id.IntegerValue))
    End Sub

    <Fact>
    Public Sub RoomDataWritesASheetOfEachChosenRoomFromTheTemplatesMergeFields()
        PluginSession.Open()
        Dim dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "rds-" & Guid.NewGuid().ToString("N"))).FullName
        ' The template the plug-in ships, offered as the dialog opens, for rooms 101 and 102. It ends opening the folder in the
        ' Windows explorer, which is not to be had here.
        roomDataRun("101", "cmdRDSCreate", Sub(f)
                                           PluginSession.Ctl(Of DataGridView)(f, "dgv").Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(1).Value) = "102").Selected = True
                                           PluginSession.Ctl(Of TextBox)(f, "tbOutFolder").Text = dir
                                           PluginSession.Ctl(Of TextBox)(f, "tbRDSName").Text = "<Number>-<Name>"
                                           PluginSession.Ctl(Of CheckBox)(f, "cbIgnoreDatalessRooms").Checked = False
                                           PluginSession.Ctl(Of CheckBox)(f, "cbMultiPage").Checked = False
                                       End Sub)
        For Each sheet In {"101 Office", "102 Meeting"}
            Using z As New IO.Compression.ZipArchive(File.OpenRead(Path.Combine(dir, sheet.Replace(" ", "-") & ".docx")))
                ' The text shown: the fields' results, not their codes.
                Dim text = Xml.Linq.XDocument.Load(z.GetEntry("word/document.xml").Open()).Descendants(Xml.Linq.XName.Get("t", "http://schemas.openxmlformats.org/wordprocessingml/2006/main"))
                Assert.Equal(sheet, String.Concat(text.Select(Function(t) t.Value)))
            End Using
        Next
    End Sub
    Private Shared ReadOnly floorTypes As String() = {
        "FloorType	id=40	name=Generic 150mm	cat=OST_Floors	p.FLOOR_ATTR_DEFAULT_THICKNESS_PARAM:d=0.5",
        "FloorType	id=41	name=Tiles 20mm	cat=OST_Floors	p.FLOOR_ATTR_DEFAULT_THICKNESS_PARAM:d=0.1"}

    Private Shared Function floors(doc As Document) As List(Of Floor)
        Return New FilteredElementCollector(doc).OfClass(GetType(Floor)).Cast(Of Floor)().ToList()
    End Function

    <Fact>
    Public Sub RoomFloorsLaysAFloorOfTheChosenTypeInEachPickedRoom()
        Dim doc = PluginSession.Open(model({14}, floorTypes))
        PluginSession.WhenShown("roomFloorsForm", Sub(f)
                                                      PluginSession.Ctl(Of ComboBox)(f, "comboFloors").Text = "Generic 150mm"
                                                      PluginSession.Ctl(Of TextBox)(f, "tbOffset").Text = "0"
                                                      For Each c In {"cbDoors", "cbOffsetbyThickness", "cbUseRoomFloor", "cbRoomNum"}
                                                          PluginSession.Ctl(Of CheckBox)(f, c).Checked = c = "cbRoomNum"
                                                      Next
                                                      press(f, "cmdPick")
                                                  End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.roomFloors"))
        Dim floor = floors(doc).Single()
        Assert.Equal({40, 2}, {floor.GetTypeId().IntegerValue, floor.LevelId.IntegerValue})
        Dim box = floor.get_BoundingBox(Nothing)
        Assert.Equal({0.0, 0, 20, 20}, {box.Min.X, box.Min.Y, box.Max.X, box.Max.Y}.Select(Function(x) Math.Round(x, 6)))
        Assert.Equal("101", floor.LookupParameter("RoomNumber_ZentaDex").AsString())
    End Sub
    <Fact>
    Public Sub RoomFloorsNumberingFloorsInAViewWithoutRoomsLaysNone()
        Dim doc = PluginSession.Open(String.Join(vbLf, model({}, floorTypes).Split(ControlChars.Lf).Where(Function(l) Not l.Contains("cat=OST_Rooms"))))
        PluginSession.WhenShown("roomFloorsForm", Sub(f)
                                                      PluginSession.Ctl(Of ComboBox)(f, "comboFloors").Text = "Generic 150mm"
                                                      PluginSession.Ctl(Of CheckBox)(f, "cbRoomNum").Checked = True
                                                      press(f, "cmdAllInView")
                                                  End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.roomFloors"))
        Assert.Empty(floors(doc))
    End Sub
    <Fact>
    Public Sub RoomHeightsRaisesEachRoomToTheCeilingAboveIt()
        Dim doc = PluginSession.Open(model({},
            "ViewFamilyType	id=30	name=3D View	x.viewfamily:s=ThreeDimensional",
            "FloorType	id=31	name=Ceiling	cat=OST_Ceilings	p.FLOOR_ATTR_DEFAULT_THICKNESS_PARAM:d=0.1",
            "Ceiling	id=32	name=Ceiling	cat=OST_Ceilings	type=31	level=2	x.boundary:s=Line 0 0 9 20 0 9;Line 20 0 9 20 20 9;Line 20 20 9 0 20 9;Line 0 20 9 0 0 9	p.CEILING_HEIGHTABOVELEVEL_PARAM:d=9"))
        PluginSession.WhenShown("roomHeightsForm", Sub(f) press(f, "cmdOK"))
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.roomHeights"))
        Dim office = doc.GetElement(New ElementId(14)), meeting = doc.GetElement(New ElementId(15))
        Assert.Equal({9.0, 9}, {office.get_Parameter(BuiltInParameter.ROOM_UPPER_OFFSET).AsDouble(), office.LookupParameter("RoomHeight_ZentaDex").AsDouble()})
        ' Nothing above the meeting room: its limit stays.
        Assert.Equal(10.0, meeting.get_Parameter(BuiltInParameter.ROOM_UPPER_OFFSET).AsDouble())
    End Sub
    <Fact>
    Public Sub RoomMassesPlacesAMassOfEachPickedRoomInAMaterialOfItsValue()
        Dim doc = PluginSession.Open(model({30}, lab,
            "ViewFamilyType	id=31	name=3D View	x.viewfamily:s=ThreeDimensional",
            "FillPatternElement	id=32	name=<Solid fill>"))
        PluginSession.WhenShown("roomMassesForm", Sub(f)
                                                      PluginSession.Ctl(Of ComboBox)(f, "comboPar").Text = "Name"
                                                      press(f, "cmdPick")
                                                  End Sub)
        PluginSession.WhenShown("roomMassesForm", Sub(f) press(f, "cmdCancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.roomMasses"))
        Dim mass = New FilteredElementCollector(doc).OfClass(GetType(FamilyInstance)).Cast(Of FamilyInstance)().Single(Function(i) i.Symbol.Family.Name.StartsWith("RoomMass_"))
        Assert.Equal("RoomMass_Name_Lab_Lab", mass.Symbol.Family.Name)
        Assert.Equal("RmMassMat_Name_Lab", doc.GetElement(mass.LookupParameter("RoomMassMaterial").AsElementId()).Name)
        ' In the room's phase.
        Assert.Equal(1, mass.CreatedPhaseId.IntegerValue)
    End Sub
    <Fact>
    Public Sub AreaMassesMassesEveryAreaOfTheSchemeAndShowsEachValueInAView()
        Dim doc = PluginSession.Open(model({},
            "ViewFamilyType	id=30	name=3D View	x.viewfamily:s=ThreeDimensional",
            "FillPatternElement	id=31	name=<Solid fill>",
            "LinePatternElement	id=32	name=Dash	x.segments:s=Dash 0.01;Space 0.01",
            "AreaScheme	id=33	name=Gross Building	cat=OST_AreaSchemes",
            "Area	id=34	cat=OST_Areas	level=2	loc=P 20 10 0 0	x.boundary:s=Line 0 0 0 40 0 0;Line 40 0 0 40 20 0;Line 40 20 0 0 20 0;Line 0 20 0 0 0 0	p.ROOM_NUMBER@Number:s=A1	p.ROOM_NAME@Name:s=Ground	p.AREA_SCHEME_ID:e=33",
            "Area	id=35	cat=OST_Areas	level=3	loc=P 20 10 10 0	x.boundary:s=Line 0 0 10 40 0 10;Line 40 0 10 40 20 10;Line 40 20 10 0 20 10;Line 0 20 10 0 0 10	p.ROOM_NUMBER@Number:s=A2	p.ROOM_NAME@Name:s=First	p.AREA_SCHEME_ID:e=33"))
        PluginSession.WhenShown("areaMassesForm", Sub(f)
                                                      PluginSession.Ctl(Of ComboBox)(f, "comboAreaScheme").Text = "Gross Building"
                                                      PluginSession.Ctl(Of ComboBox)(f, "comboPar").Text = "Name"
                                                      press(f, "cmdAll")
                                                  End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.areaMasses"))
        Dim masses = New FilteredElementCollector(doc).OfClass(GetType(FamilyInstance)).Cast(Of FamilyInstance)().Where(Function(i) i.Symbol.Family.Name.StartsWith("AreaMass_")).ToList()
        Assert.Equal({"AreaMass_Name_Ground_Ground_A1_Gross Building", "AreaMass_Name_First_First_A2_Gross Building"}, masses.Select(Function(m) m.Symbol.Family.Name))
        Assert.Equal({"AreaMat_Name_Ground_Gross Building", "AreaMat_Name_First_Gross Building"}, masses.Select(Function(m) doc.GetElement(m.LookupParameter("AreaMassMaterial").AsElementId()).Name))
        Assert.Equal({"Area Masses-Name", "Area Masses-Name-Ground", "Area Masses-Name-First"}, New FilteredElementCollector(doc).OfClass(GetType(View3D)).Select(Function(v) v.Name))
    End Sub
    <Fact>
    Public Sub RoomSizesWritesEachRoomsLengthAndWidthFromItsWalls()
        Dim doc = PluginSession.Open()
        PluginSession.WhenShown("roomSizesForm", Sub(f) press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.roomSizes"))
        Dim store = doc.GetElement(New ElementId(16))
        Assert.Equal({40.0, 20}, {store.LookupParameter("RoomLength_ZentaDex").AsDouble(), store.LookupParameter("RoomWidth_ZentaDex").AsDouble()})
        ' Each room tagged (Yes) with the plug-in's Room Tag-WithSizes, which the model lacked.
        Assert.Equal(3, New FilteredElementCollector(doc).OfClass(GetType(IndependentTag)).Where(Function(t) DirectCast(doc.GetElement(t.GetTypeId()), FamilySymbol).Family.Name = "Room Tag-WithSizes").Count())
    End Sub
    ' Process Room on 101 after a full run: 101 gets its tag anew, the other rooms keep theirs, one tag each.
    <Fact>
    Public Sub RoomSizesOnAPickedRoomRetagsThatRoomAlone()
        Dim doc = PluginSession.Open(model({14}))
        PluginSession.WhenShown("roomSizesForm", Sub(f) press(f, "cmdOK"))
        PluginSession.Run("ZentaDex.roomSizes")
        PluginSession.WhenShown("roomSizesForm", Sub(f) press(f, "cmdRoom"))
        PluginSession.WhenShown("roomSizesForm", Sub(f) press(f, "cmdCancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.roomSizes"))
        Assert.Equal({14, 15, 16}, New FilteredElementCollector(doc).OfClass(GetType(IndependentTag)).Cast(Of IndependentTag)().
            SelectMany(Function(t) t.GetTaggedLocalElementIds()).Select(Function(i) i.IntegerValue).OrderBy(Function(i) i))
    End Sub
    <Fact>
    Public Sub AreaCropsMakesADependentViewOfTheActivePlanForEachAreaOfTheTickedTypes()
        Dim doc = PluginSession.Open(model({},
            "AreaScheme	id=30	name=Gross Building	cat=OST_AreaSchemes",
            "ViewPlan	id=31	name=Level 1 Areas	cat=OST_Views	level=2	x.viewtype:s=AreaPlan	x.areascheme:e=30	p.VIEW_SCALE:i=100",
            "Area	id=32	cat=OST_Areas	level=2	loc=P 10 10 0 0	x.boundary:s=Line 0 0 0 20 0 0;Line 20 0 0 20 20 0;Line 20 20 0 0 20 0;Line 0 20 0 0 0 0	p.ROOM_NUMBER@Number:s=A1	p.ROOM_NAME@Name:s=West	p.AREA_SCHEME_ID:e=30	p.ROOM_OCCUPANCY@Area Type:s=Office Area",
            "Area	id=33	cat=OST_Areas	level=2	loc=P 30 10 0 0	x.boundary:s=Line 20 0 0 40 0 0;Line 40 0 0 40 20 0;Line 40 20 0 20 20 0;Line 20 20 0 20 0 0	p.ROOM_NUMBER@Number:s=A2	p.ROOM_NAME@Name:s=East	p.AREA_SCHEME_ID:e=30	p.ROOM_OCCUPANCY@Area Type:s=Store Area"))
        PluginSession.WhenShown("areaCropsForm", Sub(f)
                                                     PluginSession.Ctl(Of ComboBox)(f, "lbPlanTemplate").Text = "<Active View>"
                                                     PluginSession.Ctl(Of ComboBox)(f, "lbAreaTemplate").Text = "<Select>"
                                                     PluginSession.Ctl(Of TextBox)(f, "tbNameTemplate").Text = "<Name>-<Number>"
                                                     For Each c In {"cbCommon", "cbOffice", "cbExterior", "cbFloor", "cbVertical", "cbStore"}
                                                         PluginSession.Ctl(Of CheckBox)(f, c).Checked = c = "cbStore" OrElse c = "cbOffice"
                                                     Next
                                                     press(f, "cmdOK")
                                                 End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.areaCrops"))
        Dim made = New FilteredElementCollector(doc).OfClass(GetType(ViewPlan)).Cast(Of ViewPlan)().Where(Function(v) v.GetPrimaryViewId().IntegerValue = 20).ToList()
        Assert.Equal({"West-A1", "East-A2"}, made.Select(Function(v) v.Name))
        ' Each cropped to its area and the offset (a foot), with the crop parameter that the plug-in sets by its number (-1005094).
        Assert.Equal({"-1 -1 21 21", "19 -1 41 21"}, made.Select(Function(v) String.Join(" ", {v.CropBox.Min.X, v.CropBox.Min.Y, v.CropBox.Max.X, v.CropBox.Max.Y}.Select(Function(x) Math.Round(x, 6)))))
        Assert.All(made, Sub(v) Assert.Equal(1, v.Parameter(CType(-1005094, BuiltInParameter)).AsInteger()))
    End Sub
    ' Naming Template in a model without areas leaves the dialog as it was.
    <Fact>
    Public Sub AreaCropsNamingTemplateWithoutAreasKeepsTheDialog()
        PluginSession.Open()
        PluginSession.WhenShown("areaCropsForm", Sub(f)
                                                     press(f, "cmdNameStr")
                                                     press(f, "cmdCancel")
                                                 End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.areaCrops"))
    End Sub
    <Fact>
    Public Sub LinesToBoundariesTurnsThePickedLinesIntoRoomSeparationLines()
        Dim doc = PluginSession.Open(model({30, 31},
            "ModelLine	id=30	cat=OST_Lines	loc=C Line 10 0 0 10 20 0",
            "ModelLine	id=31	cat=OST_Lines	loc=C Line 0 10 0 10 10 0"))
        PluginSession.WhenShown("linesToBoundariesForm", Sub(f)
                                                             PluginSession.Ctl(Of CheckBox)(f, "cbRooms").Checked = True
                                                             PluginSession.Ctl(Of CheckBox)(f, "cbDelete").Checked = True
                                                             press(f, "cmdOK")
                                                         End Sub)
        PluginSession.WhenShown("linesToBoundariesForm", Sub(f) press(f, "cmdCancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.linesToBoundaries"))
        Assert.Null(doc.GetElement(New ElementId(30)))
        Assert.Null(doc.GetElement(New ElementId(31)))
        Dim lines = New FilteredElementCollector(doc).OfCategory(BuiltInCategory.OST_RoomSeparationLines).OfClass(GetType(CurveElement)).Cast(Of CurveElement)().ToList()
        Assert.Equal({"(10, 0, 0)-(10, 20, 0)", "(0, 10, 0)-(10, 10, 0)"}, lines.Select(Function(l) l.GeometryCurve.GetEndPoint(0).ToString() & "-" & l.GeometryCurve.GetEndPoint(1).ToString()))
        Assert.All(lines, Sub(l) Assert.NotNull(DirectCast(l, ModelCurve).SketchPlane))
    End Sub
    <Fact>
    Public Sub DeleteLevelMovesTheRoomsOfTheLevelToAnotherAndDeletesIt()
        Dim doc = PluginSession.Open()
        PluginSession.WhenShown("dataViewGridForm", Sub(f) choose(f, "Level 2"))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) choose(f, "Level 1"))
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.deleteLevel"))
        Assert.Null(doc.GetElement(New ElementId(3)))
        Dim store = New FilteredElementCollector(doc).OfCategory(BuiltInCategory.OST_Rooms).Cast(Of Architecture.Room)().Single(Function(r) r.Name = "Store")
        Assert.Equal({"201", "2"}, {store.Number, store.LevelId.ToString()})
    End Sub
    <Fact>
    Public Sub RenumberAllDoorsNumbersTheDoorsOfEachNumberedRoomInTurn()
        Dim door = Function(id As Integer, x As Integer, y As Integer) "FamilyInstance	id=" & id & "	name=0915 x 2134mm	cat=OST_Doors	type=11	level=2	loc=P " & x & " " & y & " 0 0	p.ALL_MODEL_MARK@Mark:s=X" & id
        Dim doc = PluginSession.Open(model({},
            "Architecture.Room	id=30	cat=OST_Rooms	level=2	loc=P 50 10 0 0	x.boundary:s=Line 40 0 0 60 0 0;Line 60 0 0 60 20 0;Line 60 20 0 40 20 0;Line 40 20 0 40 0 0	p.ROOM_NUMBER@Number:s=	p.ROOM_NAME@Name:s=Void",
            door(31, 35, 5), door(32, 5, 5), door(33, 15, 5), door(34, 50, 5), door(35, 90, 90)))
        PluginSession.WhenShown("RenumDoorsForm", Sub(f)
                                                      numberRow(f, "D", "", "-", "Numeric", "")
                                                      PluginSession.Ctl(Of TextBox)(f, "tbFilter").Text = ""
                                                      press(f, "cmdAllDoors")
                                                  End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumDoorWinaDoor"))
        ' By room, in the rooms' order, the doors of a room in theirs; a door of an unnumbered room or of none keeps its
        ' mark.
        Assert.Equal({"D101-1", "D102-1", "D102-2", "D101-2", "D101-3", "X34", "X35"}, {12, 13, 31, 32, 33, 34, 35}.Select(Function(i) par(doc, i, "Mark")))
    End Sub
    ' Letters run on past Z: a room's 27th door gets AA.
    <Fact>
    Public Sub RenumberAllDoorsLettersRunOnPastZ()
        Dim doc = PluginSession.Open(model({}, Enumerable.Range(31, 26).Select(Function(i) "FamilyInstance	id=" & i & "	name=0915 x 2134mm	cat=OST_Doors	type=11	level=2	loc=P 30 5 0 0	p.ALL_MODEL_MARK@Mark:s=X").ToArray()))
        PluginSession.WhenShown("RenumDoorsForm", Sub(f)
                                                      numberRow(f, "D", "", "-", "AlphaUpper", "")
                                                      PluginSession.Ctl(Of TextBox)(f, "tbFilter").Text = ""
                                                      press(f, "cmdAllDoors")
                                                  End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumDoorWinaDoor"))
        Assert.Equal({"D102-A", "D102-Z", "D102-AA"}, {13, 55, 56}.Select(Function(i) par(doc, i, "Mark")))
    End Sub

    <Fact>
    Public Sub BatchRenumberMovesOnlyThePartAfterTheDotOfADottedNumber()
        Dim doc = PluginSession.Open(model({}, lab.Replace("Number:s=301", "Number:s=2.05")))
        PluginSession.WhenShown("RenumRoomsBatchForm", Sub(f)
                                                           Dim lb = PluginSession.Ctl(Of ListBox)(f, "lbRms")
                                                           lb.SetSelected(lb.Items.IndexOf("2.05:Lab"), True)
                                                           PluginSession.Ctl(Of TextBox)(f, "tbInc").Text = "3"
                                                           press(f, "cmdProcess")
                                                       End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumRoomsBatch"))
        Assert.Equal("2.08", par(doc, 30, "Number"))
    End Sub

    ' With door openings asked for, the boundary's arc (bulging to x 15) is followed in short lines, not cut by its chord.
    <Fact>
    Public Sub RoomFloorsWithDoorsFollowTheArcOfACurvedWall()
        Dim curved = lab.Replace("Line 10 -10 0 10 0 0", "Arc 10 -5 0 1 0 0 0 1 0 5 -1.5707963267949 1.5707963267949")
        Dim doc = PluginSession.Open(model({30}, floorTypes.Concat({curved}).ToArray()))
        PluginSession.WhenShown("roomFloorsForm", Sub(f)
                                                      PluginSession.Ctl(Of ComboBox)(f, "comboFloors").Text = "Generic 150mm"
                                                      PluginSession.Ctl(Of TextBox)(f, "tbOffset").Text = "0"
                                                      For Each c In {"cbDoors", "cbOffsetbyThickness", "cbUseRoomFloor", "cbRoomNum"}
                                                          PluginSession.Ctl(Of CheckBox)(f, c).Checked = c = "cbDoors"
                                                      Next
                                                      press(f, "cmdPick")
                                                  End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.roomFloors"))
        Assert.InRange(floors(doc).Single().get_BoundingBox(Nothing).Max.X, 14.9, 15.0001)
    End Sub

    <Fact>
    Public Sub RoomFloorsTakesTheRoomsFloorFinishElseTheDefaultType()
        Dim doc = PluginSession.Open(model({}, floorTypes.Concat({lab & "	p.ROOM_FINISH_FLOOR@Floor Finish:s=Tiles 20mm"}).ToArray()))
        PluginSession.WhenShown("roomFloorsForm", Sub(f)
                                                      PluginSession.Ctl(Of ComboBox)(f, "comboFloors").Text = "Generic 150mm"
                                                      PluginSession.Ctl(Of TextBox)(f, "tbOffset").Text = "0"
                                                      For Each c In {"cbDoors", "cbOffsetbyThickness", "cbUseRoomFloor", "cbUseDefaultFloor", "cbRoomNum"}
                                                          PluginSession.Ctl(Of CheckBox)(f, c).Checked = c = "cbUseRoomFloor" OrElse c = "cbUseDefaultFloor"
                                                      Next
                                                      press(f, "cmdAllRooms")
                                                  End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.roomFloors"))
        ' The floors of the lab (x 0 to 10) and of the office (to 20).
        Dim typeTo = Function(y As Double, x As Double) floors(doc).Single(Function(fl) fl.get_BoundingBox(Nothing).Min.Y = y AndAlso fl.get_BoundingBox(Nothing).Max.X = x).GetTypeId().IntegerValue
        Assert.Equal({41, 40}, {typeTo(-10, 10), typeTo(0, 20)})
    End Sub

    <Fact>
    Public Sub AddRoomsImportWritesTheListedValuesIntoTheRoomsOfTheirUniqueIds()
        Dim doc = PluginSession.Open()
        Dim list = Path.Combine(Path.GetTempPath(), "rooms-" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllText(list, "UniqueID,Name" & vbCrLf & doc.GetElement(New ElementId(14)).UniqueId & ",Board Room" & vbCrLf & "nowhere,Lost" & vbCrLf)
        PluginSession.WhenShown("AddRoomsForm", Sub(f)
                                                    PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = list
                                                    press(f, "cmdImport")
                                                End Sub)
        Dim logged As New List(Of String)
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                        logged.AddRange(PluginSession.Ctl(Of DataGridView)(f, "DataGridView").Rows.Cast(Of DataGridViewRow)().
                                                            SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)()).Select(Function(c) CStr(c.Value)))
                                                        ok(f)
                                                    End Sub)
        PluginSession.WhenShown("AddRoomsForm", Sub(f) press(f, "cmdCancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.AddRooms"))
        Assert.Equal({"Board Room", "Meeting"}, {14, 15}.Select(Function(i) par(doc, i, "Name")))
        Assert.Contains("nowhere", logged)
    End Sub
End Class
