''' <summary>
''' Monitoring, utilities and finding, and the plug-in's start: the commands run as their ribbon buttons run them on
''' the sample model (rooms 101 Office and 102 Meeting selected, room 201 Store not; five walls of one type on Level 1,
''' whose plan is the active view; sheet A101; project information 24), their forms worked as a user works them.
''' </summary>
Public Class UtilitiesTests

    ''' <summary>
    ''' Element ids of the sample model's three rooms. Office and Meeting are the two selected
    ''' rooms, and Store is the unselected one, so the assertions can tell picked elements from
    ''' elements left alone.
    ''' </summary>
    Private Shared ReadOnly Office As New ElementId(14), Meeting As New ElementId(15), Store As New ElementId(16)

    ' The sample model with more lines.
    Private Shared Function Model(ParamArray lines As String()) As String
        ' A newline goes before the added records so the first one doesn't run onto the file's
        ' last line, and one goes after them to end the last record. With no lines given, the
        ' result is the file followed by an empty line.
        Return File.ReadAllText("sample.model") & vbLf & String.Join(vbLf, lines) & vbLf
    End Function

    ' A button pressed as a user presses it: it takes the focus first (the commands tell the buttons apart by it).
    Private Shared Sub Press(f As Form, name As String)
        Dim b = PluginSession.Ctl(Of Button)(f, name)
        b.Select()
        ' The click comes after the focus moves, so a handler that looks for the focused button
        ' finds this one.
        b.PerformClick()
    End Sub

    ' A grid dialog: the rows named are picked (all when none is) and its button pressed. The button is pressed as on
    ' the host's Windows, where its click is handled before the dialog closes (Mono closes it first, and the form puts
    ' back its saved selection as it closes).
    Private Shared Sub PickRows(f As Form, ParamArray rows As Integer())
        Dim grid = PluginSession.Ctl(Of DataGridView)(f, "DataGridView")
        ' Clears whatever the grid selected on its own, usually its first row, so only the rows
        ' named below end up selected.
        grid.ClearSelection()
        For Each r As DataGridViewRow In grid.Rows
            ' Row numbers are zero-based, so PickRows(f, 1) selects only the second row. An empty
            ' list selects every row.
            r.Selected = rows.Length = 0 OrElse rows.Contains(r.Index)
        Next
        ' The button's DialogResult is kept so it can be handed to the form after the click.
        Dim ok = PluginSession.Ctl(Of Button)(f, "cmdOK"), result = ok.DialogResult
        ' With no DialogResult on the button, the click doesn't set the form's result, so the form
        ' stays open while the click handler runs.
        ok.DialogResult = DialogResult.None
        ok.PerformClick()
        ' Setting the form's DialogResult now ends the modal dialog with the result the button
        ' would have given it.
        f.DialogResult = result
    End Sub

    ' A grid cell clicked with the mouse.
    Private Shared Sub Click(grid As DataGridView, cell As DataGridViewCell)
        ' The rectangle is in grid client coordinates, and the centre of it is where the mouse
        ' lands. A cell that isn't displayed gives an empty rectangle, so the point would fall at
        ' the grid's corner.
        Dim box = grid.GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, False)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, box.X + box.Width \ 2, box.Y + box.Height \ 2, 0)
        ' The four handlers run in the order a real left click raises them: down, up, mouse click,
        ' click. OnClick takes plain EventArgs, and the others take the same mouse arguments.
        For Each name In {"OnMouseDown", "OnMouseUp", "OnMouseClick", "OnClick"}
            ' These On… methods are protected, so they are reached through reflection as
            ' non-public instance methods.
            Dim m = GetType(DataGridView).GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            m.Invoke(grid, {If(name = "OnClick", EventArgs.Empty, e)})
        Next
    End Sub

    Private Shared Function Rows(grid As DataGridView) As String
        ' Flattens the grid to text, with cells joined by ";" and rows by " | ". For example, rows
        ' holding (a, b) and (c) give "a;b | c". Null cell values join as empty text.
        Return String.Join(" | ", grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(";", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))))
    End Function

    ' A file dialog: the file name typed and the dialog accepted.
    Private Shared Sub ChooseFile(f As Form, file As String)
        Dim all As New List(Of Control)
        ' Collects the whole control tree depth-first, because the file name box sits inside
        ' nested containers rather than directly on the form.
        Dim walk As Action(Of Control) = Sub(c)
                                             all.Add(c)
                                             For Each x As Control In c.Controls
                                                 walk(x)
                                             Next
                                         End Sub
        walk(f)
        ' Takes the first control that is exactly a ComboBox, not a subclass, whose text has no
        ' "*", so the file-type filter box is passed over. First throws if no such box exists.
        all.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("*")).Text = file
        ' The dialog's accept button stands for OK. A dialog with no AcceptButton fails here with
        ' a null reference.
        DirectCast(f.AcceptButton, Button).PerformClick()
    End Sub

    ' A change made to the model as another tool of the host makes it.
    Private Shared Function Change(doc As Document, work As Action) As TransactionStatus
        ' The transaction is disposed when the Using ends, including after the Return below.
        Using t As New Transaction(doc, "edit")
            t.Start()
            work()
            ' The status from Commit is what the tests check. For example, it is RolledBack when
            ' the deletion guard refuses a delete, and Committed otherwise.
            Return t.Commit()
        End Using
    End Function

    Private Shared Function Warned(doc As Document) As List(Of ElementId)
        ' Gathers the failing elements of every warning into one list, keeping duplicates, so an
        ' element in two warnings appears twice. The exact-list assertions therefore also check
        ' the number of warnings.
        Return doc.GetWarnings().SelectMany(Function(w) w.GetFailingElements()).ToList()
    End Function

    Private Shared Function Param(e As Element, name As String) As String
        Dim p = e.LookupParameter(name)
        ' Returns Nothing when the element has no such parameter. Text parameters come back raw,
        ' and the other storage types come back as their display string, so an integer flag of 1
        ' reads as "1".
        Return If(p Is Nothing, Nothing, If(p.StorageType = StorageType.String, p.AsString(), p.AsValueString()))
    End Function

    ' ---- monitoring ----

    <Fact>
    Public Sub ChangeProtectionMarksThePickedElementsAndWarnsWhenTheyChange()
        Dim doc = PluginSession.Open()
        ' The form handler is registered before Run because the form opens while the command is
        ' running.
        PluginSession.WhenShown("changeProtectForm", Sub(f) Press(f, "cmdProtect"))
        Assert.Contains("changeProtect: Succeeded", PluginSession.Run("ZentaDex.changeProtect"))
        Assert.Equal("1", Param(doc.GetElement(Office), "ChangeProtected_ZentaDex"))
        ' Element 24 is the project information, and its list ends with a comma after each id: the
        ' two selected rooms, 14 and 15.
        Assert.Equal("14,15,", Param(doc.GetElement(New ElementId(24)), "ChangeProtectedIds_ZentaDex"))
        Change(doc, Sub() doc.GetElement(Office).LookupParameter("Name").Set("Board"))
        Change(doc, Sub() doc.GetElement(Store).LookupParameter("Name").Set("Archive"))
        ' Only Office warns. Store was changed but never protected, and Meeting is protected but
        ' was left unchanged.
        Assert.Equal({Office}, Warned(doc))
    End Sub

    <Fact>
    Public Sub DeletionProtectionRefusesToDeleteThePickedElements()
        Dim doc = PluginSession.Open()
        PluginSession.WhenShown("deleteProtectForm", Sub(f) Press(f, "cmdProtect"))
        Assert.Contains("deleteProtect: Succeeded", PluginSession.Run("ZentaDex.deleteProtect"))
        ' Deleting a protected room is refused and its transaction rolled back. Store, which isn't
        ' protected, deletes and commits.
        Assert.Equal(TransactionStatus.RolledBack, Change(doc, Sub() doc.Delete(Office)))
        Assert.NotNull(doc.GetElement(Office))
        Assert.Equal(TransactionStatus.Committed, Change(doc, Sub() doc.Delete(Store)))
        Assert.Null(doc.GetElement(Store))
    End Sub

    <Fact>
    Public Sub RevisionMonitorStampsChangedElementsWithDateAndUser()
        Dim doc = PluginSession.Open()
        PluginSession.WhenShown("revisionForm", Sub(f) Press(f, "cmdEnable"))
        Assert.Contains("revisionMonitor: Succeeded", PluginSession.Run("ZentaDex.revisionMonitor"))
        ' Wall 5 is moved, and wall 6, of the same type on the same level, is left untouched, so
        ' the stamp has to follow the change rather than the type.
        Dim wall = doc.GetElement(New ElementId(5)), untouched = doc.GetElement(New ElementId(6))
        Change(doc, Sub() ElementTransformUtils.MoveElement(doc, wall.Id, New XYZ(1, 0, 0)))
        ' Only the first ten characters, the date, are compared, so whatever follows the date in
        ' the stamp goes unchecked.
        Assert.Equal(Now.ToString("yyyy/MM/dd"), Param(wall, "Revised_ZentaDex").Substring(0, 10))
        Assert.Equal(doc.Application.Username, Param(wall, "RevisedBy_ZentaDex"))
        Assert.True(String.IsNullOrEmpty(Param(untouched, "Revised_ZentaDex")))
    End Sub

    ' Nothing picked (Esc): Clear Revisions tells the host it was cancelled, not done.
    <Fact>
    Public Sub ClearRevisionsWithThePickCancelledIsCancelled()
        ' Removing every selection mark from the model text leaves nothing preselected, which is
        ' how the test stands in for a pick cancelled with Esc.
        PluginSession.Open(File.ReadAllText("sample.model").Replace(vbTab & "sel=1", ""))
        Assert.Contains("RemoveRevisionMarker: Cancelled", PluginSession.Run("ZentaDex.RemoveRevisionMarker"))
    End Sub

    ' The start-up handlers: opening a model whose project information switches monitoring on sets it going.
    <Fact>
    Public Sub OpeningAProtectedModelGuardsItsProtectedElements()
        ' Change protection covers room 15 and deletion protection covers room 14, the reverse of
        ' the tests above, so each guard is seen acting on one element only.
        Dim doc = PluginSession.Open(File.ReadAllText("sample.model").Replace("p:Project Name:s=Sample Office",
            "p:Project Name:s=Sample Office	p:ChangeMonitor_ZentaDex:i=1	p:ChangeProtectedIds_ZentaDex:s=15,	p:DeleteMonitor_ZentaDex:i=1	p:DeleteProtectedIds_ZentaDex:s=14,"))
        Change(doc, Sub() doc.GetElement(Meeting).LookupParameter("Name").Set("Board"))
        Change(doc, Sub() doc.GetElement(Store).LookupParameter("Name").Set("Archive"))
        ' Meeting, which is change-protected, warns. Store, which isn't, does not.
        Assert.Equal({Meeting}, Warned(doc))
        Assert.Equal(TransactionStatus.RolledBack, Change(doc, Sub() doc.Delete(Office)))
        ' Meeting is only change-protected, so its deletion goes through.
        Assert.Equal(TransactionStatus.Committed, Change(doc, Sub() doc.Delete(Meeting)))
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                        ' The check runs on the list of triggers and
                                                        ' updaters before its rows are picked, which shows
                                                        ' the start-up handler registered the change
                                                        ' protector.
                                                        Assert.Contains("ZentaDex Change Protector", Rows(PluginSession.Ctl(Of DataGridView)(f, "DataGridView")))
                                                        PickRows(f)
                                                    End Sub)
        Assert.Contains("showtriggersupdaters: Succeeded", PluginSession.Run("ZentaDex.showtriggersupdaters"))
    End Sub

    <Fact>
    Public Sub RevisionsPutsTheChosenRevisionOnThePickedSheets()
        ' Adds unissued revision 40. The first grid dialog takes only its second row, and the two
        ' after it take all their rows.
        Dim doc = PluginSession.Open(Model("Revision	id=40	x.description:s=Tender	x.issued:b=0"))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickRows(f, 1))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickRows(f))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickRows(f))
        Assert.Contains("revisions: Succeeded", PluginSession.Run("ZentaDex.revisions"))
        Dim cloud = New FilteredElementCollector(doc).OfClass(GetType(RevisionCloud)).Cast(Of RevisionCloud).Single()
        ' The one new cloud lies on view 21 and carries revision 40.
        Assert.Equal(New ElementId(21), cloud.OwnerViewId)
        Assert.Equal(New ElementId(40), cloud.RevisionId)
    End Sub

    <Fact>
    Public Sub RevisionsNextAvailableTakesTheRevisionAfterTheSheetsCurrentOne()
        ' Revisions 40 and 41 exist, and view 21 already has a cloud for revision 40. The first
        ' grid dialog picks only its first row.
        Dim doc = PluginSession.Open(Model("Revision	id=40	x.description:s=Tender	x.issued:b=0", "Revision	id=41	x.description:s=Construction	x.issued:b=0",
                                           "RevisionCloud	id=42	host=40	ownerview=21"))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickRows(f, 0))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickRows(f))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickRows(f))
        Assert.Contains("revisions: Succeeded", PluginSession.Run("ZentaDex.revisions"))
        ' Revision 40 is current on the sheet, so the revision after it, 41, is added next to the
        ' existing cloud, leaving clouds for 40 and 41.
        Assert.Equal({40, 41}, New FilteredElementCollector(doc).OfClass(GetType(RevisionCloud)).Cast(Of RevisionCloud).Select(Function(c) c.RevisionId.IntegerValue).OrderBy(Function(i) i))
    End Sub

    ' ---- wall tape ----

    ' Without the tape families, which the first run loads from the plug-in's families folder.
    Private Shared ReadOnly TapeModel As String = File.ReadAllText("sample.model").Replace("@Width:d=0.65616797900262469", "@Width:d=0.65616797900262469	p:Fire Rating:s=60")

    ' The wall tape dialog: one button pressed with the rating parameter of wall types, new tape types made as needed
    ' (their line text as offered), then the dialog closed.
    Private Shared Sub Tape(button As String)
        ' The dialog is set to read the rating parameter from wall types and to create missing
        ' tape types, and then the chosen action button is pressed.
        PluginSession.WhenShown("firewallForm", Sub(f)
                                                    PluginSession.Ctl(Of ComboBox)(f, "comboPar").Text = "Fire Rating"
                                                    PluginSession.Ctl(Of RadioButton)(f, "rbType").Checked = True
                                                    PluginSession.Ctl(Of CheckBox)(f, "cbCreate").Checked = True
                                                    Press(f, button)
                                                End Sub)
        ' Two line-input prompts are accepted with the text they offer.
        PluginSession.WhenShown("InputLineForm", Sub(f) f.AcceptButton.PerformClick())
        PluginSession.WhenShown("InputLineForm", Sub(f) f.AcceptButton.PerformClick())
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickRows(f))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickRows(f))
        ' The wall tape form opens again after the action, and cancelling it there ends the
        ' command.
        PluginSession.WhenShown("firewallForm", Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
        Assert.Contains("firewall: Succeeded", PluginSession.Run("ZentaDex.firewall"))
    End Sub

    Private Shared Function Tapes(doc As Document) As List(Of FamilyInstance)
        ' A tape is any family instance of the family named line_based_text.
        Return New FilteredElementCollector(doc).OfClass(GetType(FamilyInstance)).Cast(Of FamilyInstance).Where(Function(i) i.Symbol.Family.Name = "line_based_text").ToList()
    End Function

    <Fact>
    Public Sub WallTapeTagsEveryWallOfTheViewWithItsRating()
        Dim doc = PluginSession.Open(TapeModel)
        ' The log that follows: what was missing is listed below the count.
        Dim log As String = Nothing
        ' This handler is registered before those in Tape, so it answers the first grid dialog,
        ' the log, and keeps the log's text.
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                        log = Rows(PluginSession.Ctl(Of DataGridView)(f, "DataGridView"))
                                                        PickRows(f)
                                                    End Sub)
        Tape("cmdTagAll")
        Assert.Contains("No matching 'LINE STYLE' in PROJECT for Fire Rating", log)
        Dim made = Tapes(doc)
        ' EleId begins with the wall's id before its first "{". For example, "5{0{title" reads as
        ' wall 5. All five walls, 5 to 9, get a tape.
        Assert.Equal({5, 6, 7, 8, 9}, made.Select(Function(t) CInt(Param(t, "EleId").Split("{"c)(0))).OrderBy(Function(i) i))
        ' The tape type name is built from the element type, the parameter and the value, each
        ' separated by "-".
        Assert.All(made, Sub(t) Assert.Equal("WallType-Fire Rating-60", t.Symbol.Name))
        ' ElePars holds the same three parts separated by "{".
        Assert.Equal("WallType{Fire Rating{60", Param(made(0), "ElePars"))
    End Sub

    <Fact>
    Public Sub WallTapeUpdateRetypesTheTapeOfWallsWhoseRatingChanged()
        ' The model links a copy of itself whose walls are rated 120, loaded as the host loads its links.
        Dim link = Path.Combine(Path.GetTempPath(), "zentadex-link-" & Guid.NewGuid().ToString("N") & ".model")
        ' The linked copy gives every wall type a rating of 120 instead of 60.
        File.WriteAllText(link, TapeModel.Replace("Fire Rating:s=60", "Fire Rating:s=120"))
        Dim doc = PluginSession.Open(TapeModel & "RevitLinkType	id=30	name=link	x.extpath:s=" & link & "	p.LINK_TEXT_IN_PROJECT_BROWSER:s=link.rvt" & vbLf &
                                     "RevitLinkInstance	id=31	type=30	x.linkpath:s=" & link & vbLf)
        ' The link's document is kept for its title, which the test writes into a tape's EleId
        ' below.
        Dim linked = DirectCast(doc.GetElement(New ElementId(31)), RevitLinkInstance).GetLinkDocument()
        Tape("cmdTagAll")
        ' Element 4 is the wall type, so all five walls now rate 90.
        Change(doc, Sub() doc.GetElement(New ElementId(4)).LookupParameter("Fire Rating").Set("90"))
        Tape("cmdUpdView")
        Assert.All(Tapes(doc), Sub(t) Assert.Equal("WallType-Fire Rating-90", t.Symbol.Name))
        Assert.All(Tapes(doc), Sub(t) Assert.Equal("WallType{Fire Rating{90", Param(t, "ElePars")))
        ' A tape of wall 5 of the link takes the rating of that wall's type in the link.
        Change(doc, Sub() Tapes(doc)(0).LookupParameter("EleId").Set("5{0{" & linked.Title))
        ' The tape now points at wall 5 of the link through "5{0{" and the link's title. The
        ' update reads the rating from the linked wall type, 120, not from the host's type, 90.
        Tape("cmdUpdView")
        Assert.Equal("WallType-Fire Rating-120", Tapes(doc)(0).Symbol.Name)
    End Sub

    <Fact>
    Public Sub WallTapeInASectionRunsAlongTheMiddleOfThePickedWallsFace()
        ' Sections looking north at wall 5 (40 long, 10 high) and east at wall 6 (20 long), the wall picked in each: its
        ' tape runs along the face that looks toward the viewer, at half its height.
        For Each c In {(5, "x.right:x=1 0 0	x.viewdir:x=0 -1 0", New XYZ(0, -0.328, 5), New XYZ(40, -0.328, 5)),
                       (6, "x.right:x=0 1 0	x.viewdir:x=1 0 0", New XYZ(40.328, 0, 5), New XYZ(40.328, 20, 5))}
            ' Makes section 50 the active view and marks only the wall of this case as selected,
            ' by putting sel=1 just after its id field. The tab after the id keeps id=5 from
            ' matching id=50.
            Dim doc = PluginSession.Open(TapeModel.Replace("activeview=20", "activeview=50").Replace("id=" & c.Item1 & "	", "id=" & c.Item1 & "	sel=1	") &
                "ViewSection	id=50	name=Section A	cat=OST_Views	type=73	x.viewtype:s=Section	x.origin:x=20 10 0	x.up:x=0 0 1	" & c.Item2 & vbLf)
            Tape("cmdTag")
            Dim line = DirectCast(Tapes(doc).Single().Location, LocationCurve).Curve
            ' Wall 5 runs along x from 0 to 40, 0.656 thick and 10 high. Viewed from the south
            ' (view direction 0,-1,0), its near face is at y = -0.656/2 = -0.328, and half its
            ' height is z = 5.
            Assert.True(line.GetEndPoint(0).IsAlmostEqualTo(c.Item3, 0.001), line.GetEndPoint(0).ToString())
            ' Wall 6 is seen from the east (view direction 1,0,0), so its tape lies on x = 40 +
            ' 0.328, running along y from 0 to 20.
            Assert.True(line.GetEndPoint(1).IsAlmostEqualTo(c.Item4, 0.001), line.GetEndPoint(1).ToString())
        Next
    End Sub

    <Fact>
    Public Sub WallTapeTapesAnInPlaceWallPickedInASectionAlongTheMiddleOfItsFace()
        ' A section looking north at an in-place wall 20 long and 8 high, which is picked; its tape and text types are made.
        Dim doc = PluginSession.Open(TapeModel.Replace("activeview=20", "activeview=50") &
            "ViewSection	id=50	name=Section A	cat=OST_Views	type=73	x.viewtype:s=Section	x.origin:x=20 -10 0	x.right:x=1 0 0	x.up:x=0 0 1	x.viewdir:x=0 -1 0" & vbLf &
            "Family	id=51	name=Wall Niche	x.familycategory:e=-2000011" & vbLf & "FamilySymbol	id=52	name=Wall Niche	cat=OST_Walls	host=51	p:Fire Rating:s=90" & vbLf &
            "FamilyInstance	id=53	name=Wall Niche	cat=OST_Walls	type=52	level=2	x.bbmin:x=5 -3 0	x.bbmax:x=25 -2.5 8	sel=1" & vbLf)
        Tape("cmdTag")
        Dim made = Tapes(doc).Single(), line = DirectCast(made.Location, LocationCurve).Curve
        ' The in-place wall's tape type name has no "-" between the parameter and the value,
        ' unlike the type name of a system wall.
        Assert.Equal("WallType-Fire Rating90", made.Symbol.Name)
        ' The in-place wall's box spans x 5 to 25, y -3 to -2.5 and z 0 to 8. Seen from the south,
        ' the tape lies on its y = -3 face at half the height, z = 4.
        Assert.True(line.GetEndPoint(0).IsAlmostEqualTo(New XYZ(5, -3, 4), 0.001), line.GetEndPoint(0).ToString())
        Assert.True(line.GetEndPoint(1).IsAlmostEqualTo(New XYZ(25, -3, 4), 0.001), line.GetEndPoint(1).ToString())
    End Sub

    ' ---- finding ----

    <Fact>
    Public Sub FarObjectsAreFoundAndSelected()
        ' Adds wall 53 with its line far out along x, between 5000 and 5010.
        Dim doc = PluginSession.Open(Model("Wall	id=53	name=Generic - 200mm	cat=OST_Walls	type=4	level=2	loc=C Line 5000 0 0 5010 0 0	p:Unconnected Height:d=10"))
        PluginSession.WhenShown("InputLineForm", Sub(f)
                                                     ' With 300000 typed as the limit, wall 53 alone is
                                                     ' selected.
                                                     PluginSession.Ctl(Of TextBox)(f, "TextBox1").Text = "300000"
                                                     f.AcceptButton.PerformClick()
                                                 End Sub)
        Assert.Contains("findfarobjects: Succeeded", PluginSession.Run("ZentaDex.findfarobjects"))
        Assert.Equal({New ElementId(53)}, New UIDocument(doc).Selection.GetElementIds())
    End Sub

    <Fact>
    Public Sub CopyMonitoredElementsSelectsTheMonitoringOnes()
        ' Flags Level 2 as monitoring a link element.
        Dim doc = PluginSession.Open(File.ReadAllText("sample.model").Replace("name=Level 2	cat=OST_Levels", "name=Level 2	cat=OST_Levels	x.monitorslink:b=1"))
        Assert.Contains("Selected 1 copy monitored elements", PluginSession.Run("ZentaDex.copyMonitoredElements"))
        ' The single selected element, 3, matches the count of one in the message.
        Assert.Equal({New ElementId(3)}, New UIDocument(doc).Selection.GetElementIds())
    End Sub

    ' ---- utilities ----

    <Fact>
    Public Sub MenuControlHidesTheUntickedPanel()
        PluginSession.Open()
        PluginSession.WhenShown("menuControlForm", Sub(f)
                                                       Dim grid = PluginSession.Ctl(Of DataGridView)(f, "dgMenu")
                                                       ' The Help panel isn't offered in the grid at all.
                                                       Assert.DoesNotContain("Help", Rows(grid))
                                                       ' A click in the third cell of the Numbers row
                                                       ' unticks that panel.
                                                       Click(grid, grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(1).Value) = "Numbers").Cells(2))
                                                       f.Close()
                                                   End Sub)
        Assert.Contains("menuControl: Succeeded", PluginSession.Run("ZentaDex.menuControl"))
        ' The hidden panels are saved to a file relative to the working folder.
        Dim saved = Path.Combine("data", "menuControl.txt")
        Try
            ' Each hidden panel is written with "}" after its name, so one hidden panel reads
            ' "Numbers}".
            Assert.Equal("Numbers}", File.ReadAllText(saved).Trim())
        Finally
            ' The saved file is removed even when the assertion fails, so no later run starts with
            ' the panel hidden.
            File.Delete(saved)
        End Try
    End Sub

    ' A user command (as the user commands' sheet sets it) whose file name holds six project information fields.
    <Fact>
    Public Sub UserCommandFillsEveryProjectInformationFieldOfItsFileName()
        PluginSession.Open()
        ' The pattern repeats three times, with two fields each time, which makes six fields in
        ' all.
        Dim name = String.Concat(Enumerable.Repeat("{Project Number{-{Project Name{-", 3))
        ' The second row of the sheet defines a command that opens the file named by this pattern.
        PluginSession.SetCommandField("userAddins", New String(,) {{"", "", ""}, {"file", "Brief", name & ".pdf"}})
        Dim output = PluginSession.Run("ZentaDex.userAddin1")
        ' Every field is filled from the model's project information. The file doesn't exist, so
        ' the command reports that, and the run still succeeds.
        Assert.Contains("File " & String.Concat(Enumerable.Repeat("2024-001-Sample Office-", 3)) & ".pdf does not exist.", output)
        Assert.Contains("userAddin1: Succeeded", output)
    End Sub

    <Fact>
    Public Sub ShortcutsMarkSharedKeysAndSaveTheEditedOnes()
        PluginSession.Open()
        Dim file = Path.Combine(Path.GetTempPath(), "zentadex-" & Guid.NewGuid().ToString("N") & "-KeyboardShortcuts.xml")
        ' Wall and Door share the keys WA, while Room has keys of its own.
        IO.File.WriteAllText(file, "<Shortcuts><ShortcutItem CommandName=""Wall"" CommandId=""ID_WALL"" Shortcuts=""WA"" /><ShortcutItem CommandName=""Door"" CommandId=""ID_DOOR"" Shortcuts=""WA"" /><ShortcutItem CommandName=""Room"" CommandId=""ID_ROOM"" Shortcuts=""RM"" /></Shortcuts>")
        PluginSession.WhenShown("DialogForm", Sub(f) ChooseFile(f, file))
        PluginSession.WhenShown("shortCutsForm", Sub(f)
                                                     Dim grid = PluginSession.Ctl(Of DataGridView)(f, "dgv")
                                                     ' Rows whose keys clash are painted light coral: the
                                                     ' first two rows, and not the third.
                                                     Assert.Equal({True, True, False}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.DefaultCellStyle.BackColor = Drawing.Color.LightCoral))
                                                     ' Door gets DR, which ends the clash before saving.
                                                     grid.Rows(1).Cells(1).Value = "DR"
                                                     PluginSession.Ctl(Of Button)(f, "cmdSave").PerformClick()
                                                     f.Close()
                                                 End Sub)
        PluginSession.Run("ZentaDex.shortCuts")
        ' The file is saved in place, keeping the order of its items.
        Assert.Equal({"WA", "DR", "RM"}, Xml.Linq.XDocument.Load(file).Descendants("ShortcutItem").Select(Function(x) x.Attribute("Shortcuts").Value))
    End Sub

    <Fact>
    Public Sub AboutShowsTheProductAndItsVersion()
        PluginSession.Open()
        Dim version As String = Nothing
        PluginSession.WhenShown("AboutBox1", Sub(f)
                                                 version = PluginSession.Ctl(Of Label)(f, "LabelVersion").Text
                                                 PluginSession.Ctl(Of Button)(f, "OKButton").PerformClick()
                                             End Sub)
        Assert.Contains("about: Succeeded", PluginSession.Run("ZentaDex.about"))
        ' Only the start of the label is checked. What follows "Revit Build" depends on the host.
        Assert.StartsWith("Version 1.0.0.0 - Revit Build", version)
    End Sub

    ' The analyser (001) lies in the plug-in's folder; the command starts it on the time tracker's log without waiting
    ' for it, and the analyser's window is closed as its user would close it.
    <Fact>
    Public Sub AnalyseRunsTheTimeReportProgramOnTheTimeLog()
        PluginSession.Open()
        Dim args As String = Nothing
        ' A background watcher looks through the process table every 100 ms, for up to 600 rounds,
        ' for a process whose command line names the analyser. It keeps that command line and
        ' kills the process.
        Dim watch = Tasks.Task.Run(Sub()
                                 For i = 1 To 600
                                     For Each procDir In Directory.GetDirectories("/proc").Where(Function(d) Integer.TryParse(Path.GetFileName(d), Nothing))
                                         Try
                                             ' The arguments in cmdline are separated by NUL
                                             ' characters, so turning each one into a space gives
                                             ' a readable command line.
                                             Dim cmd = File.ReadAllText(Path.Combine(procDir, "cmdline")).Replace(ChrW(0), " ")
                                             If Not cmd.Contains("BelnoRio-Analyse.exe") Then Continue For
                                             args = cmd
                                             Process.GetProcessById(CInt(Path.GetFileName(procDir))).Kill()
                                             Return
                                         Catch ex As IOException
                                         End Try
                                     Next
                                     Thread.Sleep(100)
                                 Next
                             End Sub)
        Assert.Contains("startAnalyse: Succeeded", PluginSession.Run("ZentaDex.startAnalyse"))
        ' If the analyser never starts, the watcher gives up after its rounds, args stays Nothing,
        ' and the assertions below fail.
        watch.Wait()
        Assert.Contains("BelnoRio-Analyse.exe /1", args)
        Assert.Contains("time.csv", args)
    End Sub

    <Fact>
    Public Sub WorksetsExportedFromOneModelAreAddedToAnother()
        Dim xlsx = Path.Combine(Path.GetTempPath(), "zentadex-" & Guid.NewGuid().ToString("N") & "-worksets.xlsx")
        ' A workshared model with two user worksets.
        Dim workshared = "Document	title=sample	activeview=20	x.workshared:b=1	x.workset.1:s=Shell	x.workset.2:s=Interiors"
        Dim source = PluginSession.Open(File.ReadAllText("sample.model").Replace("Document	title=sample	activeview=20", workshared))
        PluginSession.WhenShown("AddWorksetsForm", Sub(f)
                                                       ' The same file path is used for the export and for
                                                       ' the later import.
                                                       PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = xlsx
                                                       Press(f, "cmdWorksetExport")
                                                   End Sub)
        PluginSession.WhenShown("AddWorksetsForm", Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
        ' The export reports both worksets, and the form that opens again is cancelled.
        Assert.Contains("Exported 2 workset names", PluginSession.Run("ZentaDex.AddWorksets"))
        ' The target model starts with only the Shell workset.
        Dim target = PluginSession.Open(File.ReadAllText("sample.model").Replace("Document	title=sample	activeview=20", "Document	title=sample	activeview=20	x.workshared:b=1	x.workset.1:s=Shell"))
        PluginSession.WhenShown("AddWorksetsForm", Sub(f)
                                                       PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = xlsx
                                                       Press(f, "cmdWorksetImport")
                                                   End Sub)
        PluginSession.WhenShown("multipickForm", Sub(f)
                                                     Dim list = PluginSession.Ctl(Of ListBox)(f, "lbMulti")
                                                     ' Every workset offered in the list is chosen.
                                                     For i = 0 To list.Items.Count - 1
                                                         list.SetSelected(i, True)
                                                     Next
                                                     PluginSession.Ctl(Of Button)(f, "cmdOK").PerformClick()
                                                 End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickRows(f))
        PluginSession.WhenShown("AddWorksetsForm", Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
        Assert.Contains("AddWorksets: Succeeded", PluginSession.Run("ZentaDex.AddWorksets"))
        ' Interiors is added next to the existing Shell, and no duplicate Shell appears.
        Assert.Equal({"Interiors", "Shell"}, New FilteredWorksetCollector(target).OfKind(WorksetKind.UserWorkset).Select(Function(w) w.Name).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub OwnedByTellsWhoOwnsEachPickedElement()
        ' Places each selected record carrying that revised-by stamp on workset 1, which has an
        ' owner, and gives it a creator.
        PluginSession.Open(File.ReadAllText("sample.model").Replace("Document	title=sample	activeview=20", "Document	title=sample	activeview=20	x.workshared:b=1	x.workset.1:s=Shell	x.workset.1.owner:s=akhan") _
                           .Replace("p:RevisedBy_ZentaDex:s=jsmith	sel=1", "p:RevisedBy_ZentaDex:s=jsmith	x.workset:i=1	x.creator:s=jsmith	sel=1"))
        Dim output = PluginSession.Run("ZentaDex.wsOwnedBy")
        ' Splitting on the line and subtracting one gives the number of times it appears. Two
        ' means one owner line for each of the two picked elements.
        Assert.Equal(2, output.Split({"Owned by:        akhan"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("Creator:         jsmith", output)
    End Sub

    ' The Windows program that a command starts by name (Notepad, the help viewer) is found on the PATH, as there: a
    ' script of that name in a folder put first stands for it and notes what it was asked to open.
    Private Shared Function Opened(program As String, className As String) As String
        ' A fresh folder per call keeps separate runs from reading each other's args file.
        Dim dir = Path.Combine(Path.GetTempPath(), "zentadex-bin-" & Guid.NewGuid().ToString("N")), said = Path.Combine(dir, "args")
        Directory.CreateDirectory(dir)
        ' The script writes all its arguments, joined by spaces, to the args file.
        File.WriteAllText(Path.Combine(dir, program), "#!/bin/sh" & vbLf & "printf '%s' ""$*"" > " & said & vbLf)
        ' The script has to be executable before it can be found and run through PATH.
        Process.Start("chmod", "+x " & Path.Combine(dir, program)).WaitForExit()
        Dim path0 = Environment.GetEnvironmentVariable("PATH")
        ' The folder goes first in PATH, so the script is found before any real program of that
        ' name.
        Environment.SetEnvironmentVariable("PATH", dir & ":" & path0)
        Try
            Assert.Contains(className & ": Succeeded", PluginSession.Run("ZentaDex." & className))
        Finally
            ' PATH is restored even when the command fails.
            Environment.SetEnvironmentVariable("PATH", path0)
        End Try
        ' The program is started without being waited for, so the args file is polled for up to
        ' about 10 seconds.
        For i = 1 To 100
            If File.Exists(said) AndAlso File.ReadAllText(said) <> "" Then Exit For
            Thread.Sleep(100)
        Next
        ' Nothing is returned when the program never ran.
        Dim args = If(File.Exists(said), File.ReadAllText(said), Nothing)
        Directory.Delete(dir, True)
        Return args
    End Function

    <Fact>
    Public Sub OpenLogFileOpensTheLogInNotepad()
        PluginSession.Open()
        ' The log opened is revit.log in the temporary folder.
        Assert.Equal(Path.Combine(Path.GetTempPath(), "revit.log"), Opened("notepad", "openlogfile"))
    End Sub

    <Fact>
    Public Sub HelpOpensTheHelpFileInTheHelpViewer()
        PluginSession.Open()
        ' The help file sits in a help folder next to the plug-in assembly. The path is joined
        ' with backslashes as written, not through Path.Combine.
        Assert.Equal(Path.GetDirectoryName(GetType(UtilitiesTests).Assembly.Location) & "\help\zentadex2013.chm", Opened("hh.exe", "Help"))
    End Sub

End Class
