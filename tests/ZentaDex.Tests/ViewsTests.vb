''' <summary>
''' The commands on views, sheets and visibility, run as their ribbon buttons run them on the sample model (level 1 plan
''' id 20 active, sheet A101 id 21 showing it through viewport 23) with what each job works on added.
''' </summary>
Public Class ViewsTests
    ''' <summary>
    ''' Created once, when the class's shared members are first touched: a folder under the system
    ''' temp path named with a fresh Guid in its 32-digit "N" form. Lists and workbooks written by
    ''' one run therefore never meet those of another, and each test writing a file gives it its own
    ''' name inside this folder.
    ''' </summary>
    Private Shared ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "views-" & Guid.NewGuid.ToString("N"))).FullName

    ' The sample model with more lines; a line with the id of a sample line stands in its place.
    Private Shared Function Open(ParamArray lines() As String) As Document
        ' The sample model is read from the folder of the test assembly, so it must sit beside the
        ' built tests. Each call reads a fresh copy into a list, so edits made here never reach
        ' the file itself.
        Dim model = File.ReadAllLines(Path.Combine(Path.GetDirectoryName(GetType(ViewsTests).Assembly.Location), "sample.model")).ToList()
        ' The arguments are joined and split again on line feeds, so a constant that holds several
        ' model lines, such as ThreeD or Sheets, is handled line by line: each of its lines is
        ' replaced or added on its own.
        For Each l In String.Join(vbLf, lines).Split(ControlChars.Lf)
            ' Only the first tab-separated field that begins "id=" counts. A line with none, such
            ' as a Document line, gets Nothing here.
            Dim id = l.Split(ControlChars.Tab).FirstOrDefault(Function(f) f.StartsWith("id="))
            ' Fields are compared whole, not as prefixes, so "id=2" matches only a line holding
            ' exactly that field and never one holding "id=20". With no id the lambda is False for
            ' every line, which gives -1.
            Dim at = model.FindIndex(Function(m) id IsNot Nothing AndAlso m.Split(ControlChars.Tab).Contains(id))
            ' A match takes the sample line's place and keeps the sample's order. Any other line,
            ' including one with no id, is appended after the sample's lines.
            If at >= 0 Then model(at) = l Else model.Add(l)
        Next
        ' The model goes to the session as one text ending in a line feed. The Document returned
        ' is the one the commands run afterwards act on, and the one the assertions read.
        Return PluginSession.Open(String.Join(vbLf, model) & vbLf)
    End Function

    ' A button of a dialog pressed as a user presses it: it takes the focus and clicks, and the dialog closes with its
    ' result once the click is handled (as on Windows; Mono would close the dialog before running the handlers).
    Private Shared Sub Press(f As Form, name As String)
        ' The button is found by its control name in the dialog.
        Dim b = PluginSession.Ctl(Of Button)(f, name)
        ' Making the button the active control moves the focus as a real click would, so the
        ' control left behind sees the focus go before the click is handled.
        f.ActiveControl = b
        ' The button's own result is kept and then cleared, so PerformClick only raises Click and
        ' cannot close the dialog while its handlers are still running.
        Dim result = b.DialogResult
        b.DialogResult = DialogResult.None
        b.PerformClick()
        ' The button's result is put back, so it keeps its setting should the same form be shown
        ' again.
        b.DialogResult = result
        ' Setting the form's DialogResult is what closes a modal dialog with that result. A button
        ' whose result is None leaves the dialog open; the export and import buttons in this class
        ' are pressed that way.
        If result <> DialogResult.None Then f.DialogResult = result
    End Sub

    ' The filter boxes beside a grid emptied, as a user empties them when an earlier run's filters (kept in the
    ' settings) hide its rows.
    Private Shared Sub ClearFilters(g As DataGridView)
        ' Only combo boxes that sit directly in the grid's parent and whose names begin "cbFil"
        ' are emptied. Boxes nested deeper, or named otherwise, keep their text.
        For Each c In g.Parent.Controls.OfType(Of ComboBox)().Where(Function(x) x.Name.StartsWith("cbFil"))
            c.Text = ""
        Next
    End Sub

    ' The rows of a grid whose first cell holds one of the ids, selected as a user picks them.
    Private Shared Sub PickRows(f As Form, grid As String, ParamArray ids() As Integer)
        Dim g = PluginSession.Ctl(Of DataGridView)(f, grid)
        ' The filters are emptied first, so the grid shows all its rows before any is looked for.
        ClearFilters(g)
        ' The first cell is read as an integer id, and the grid's uncommitted new row is skipped
        ' since it holds no value. Ids with no row are ignored, but if none matches, the list is
        ' empty and picked(0) throws.
        Dim picked = g.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow AndAlso ids.Contains(CInt(r.Cells(0).Value))).ToList()
        ' The current cell is set to the first visible cell of the first picked row, since a grid
        ' will not make a hidden cell current. Moving the current cell also changes the selection,
        ' which is why the selection is cleared only after this step.
        g.CurrentCell = picked(0).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
        g.ClearSelection()
        ' Each picked row is then selected. The first of them also holds the current cell, as a
        ' user's click would leave it.
        picked.ForEach(Sub(r) r.Selected = True)
    End Sub

    ''' <summary>
    ''' Writes to the console every grid named "dgv", "dgrid" or "DataGridView" anywhere in the
    ''' form, searching nested containers: first the form's type name with the column headers, then
    ''' each row's cells joined by "|". It asserts nothing and changes nothing in the form.
    ''' </summary>
    Public Shared Sub DumpGrid(f As Form)
        ' Find returns controls of any kind; OfType keeps the grids among them and drops any other
        ' control that shares one of the names.
        For Each g In f.Controls.Find("dgv", True).Concat(f.Controls.Find("dgrid", True)).Concat(f.Controls.Find("DataGridView", True)).OfType(Of DataGridView)
            Console.WriteLine(f.GetType().Name & ": " & String.Join("|", g.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText)))
            For Each r As DataGridViewRow In g.Rows
                ' Unlike Rows below, this also writes the grid's new row, whose cells are empty.
                ' Concatenating with "" turns a null value into an empty text.
                Console.WriteLine("  " & String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value & "")))
            Next
        Next
    End Sub

    ' The rows of a pick list (the plug-in's grid dialog) that show one of the texts, picked, then its button pressed.
    ' A click makes the first of them the grid's current row.
    Private Shared Sub PickFromList(f As Form, ParamArray texts() As String)
        ' The plug-in's list dialog holds its grid under the name "DataGridView".
        Dim g = PluginSession.Ctl(Of DataGridView)(f, "DataGridView")
        ClearFilters(g)
        ' A row is picked when any of its cells, read as text, equals one of the texts exactly.
        ' Texts that match no row are ignored, but if none match, picked(0) throws.
        Dim picked = g.Rows.Cast(Of DataGridViewRow).Where(Function(r) r.Cells.Cast(Of DataGridViewCell).Any(Function(c) texts.Contains(c.Value & ""))).ToList()
        ' As in PickRows, the current cell goes to a visible cell of the first picked row before
        ' the selection is reset, so that row becomes the grid's current row.
        g.CurrentCell = picked(0).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
        g.ClearSelection()
        picked.ForEach(Sub(r) r.Selected = True)
        ' cmdOK closes the list with its result after the rows are selected, so the command reads
        ' the rows that were picked.
        Press(f, "cmdOK")
    End Sub

    ' The rows of a grid as its cells' text joined by "|".
    Private Shared Function Rows(f As Form, grid As String) As List(Of String)
        ' Each cell becomes text by concatenating with "", so a null cell gives an empty field. A
        ' row whose last cell is empty ends in "|", as in "Comparing|Plan Coarse|Plan Fine|". The
        ' new row is left out, so an empty grid gives an empty list.
        Return PluginSession.Ctl(Of DataGridView)(f, grid).Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value & ""))).ToList()
    End Function

    ' The Add Sheets dialog importing the file, its log read and applied, the dialog closed when it comes back: the log's rows.
    Private Shared Function SheetImport(list As String) As List(Of String)
        ' Filled by the log handler below. It stays Nothing if the log dialog never appears.
        Dim log As List(Of String) = Nothing
        ' The three handlers are registered in the order the command shows its dialogs: the Add
        ' Sheets form for the import, the log grid, then the Add Sheets form again.
        PluginSession.WhenShown("AddSheetsForm", Sub(f)
                                                    PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = list
                                                    ' The import button leaves the form open while the
                                                    ' command reads the file and shows its log.
                                                    Press(f, "cmdImport")
                                                End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                       ' The rows are read before cmdOK, while the grid
                                                       ' still holds the log.
                                                       log = Rows(f, "DataGridView")
                                                       Press(f, "cmdOK")
                                                   End Sub)
        ' On its second showing the form is cancelled, which ends the command.
        PluginSession.WhenShown("AddSheetsForm", Sub(f) Press(f, "cmdCancel"))
        ' Run returns the command's output text. It must contain "Succeeded", so an import that
        ' fails stops the calling test here.
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.AddSheets"))
        Return log
    End Function

    ''' <summary>
    ''' Each name ticks its box, and a leading "-" unticks it instead: "-cbOpen" clears cbOpen. The
    ''' dash is trimmed off to find the control.
    ''' </summary>
    Private Shared Sub Check(f As Form, ParamArray boxes() As String)
        For Each b In boxes
            PluginSession.Ctl(Of CheckBox)(f, b.TrimStart("-"c)).Checked = Not b.StartsWith("-")
        Next
    End Sub

    ''' <summary>
    ''' Returns every non-type element whose owner view has the given integer id. For a plan this
    ''' takes in its text and detail lines and, as a later count of three shows, its crop region as
    ''' well.
    ''' </summary>
    Private Shared Function Owned(doc As Document, view As Integer) As List(Of Element)
        Return New FilteredElementCollector(doc).WhereElementIsNotElementType().Where(Function(e) e.OwnerViewId.IntegerValue = view).ToList()
    End Function

    ' What the model file keeps of the elements of a class that the host API gives no reader of, as the host saves it.
    Private Shared Function Saved(doc As Document, cls As String) As List(Of String)
        ' The document is saved first, so the file on disk holds the changes the command made.
        doc.Save()
        ' The class name is matched together with its tab, so "DisplacementElement" never picks up
        ' a longer class name that starts the same way. Whole lines come back, and each caller
        ' cuts out the part it checks.
        Return File.ReadAllLines(doc.PathName).Where(Function(l) l.StartsWith(cls & vbTab)).ToList()
    End Function

    Private Shared Function Elements(Of T As Element)(doc As Document) As List(Of T)
        ' Returns the elements of class T, cast to it, in the collector's order; several tests
        ' rely on that order in their assertions.
        Return New FilteredElementCollector(doc).OfClass(GetType(T)).Cast(Of T).ToList()
    End Function

    ''' <summary>
    ''' Adds a title block family (30) with one type, A1 (31), whose sheet is 2.76 by 1.95 feet. The
    ''' two lines form one constant joined by a line feed, and Open splits them apart again.
    ''' </summary>
    Private Const TitleBlock As String = "Family	id=30	name=A1 Sheet	x.familycategory:e=-2100067" & vbLf &
        "FamilySymbol	id=31	name=A1	cat=OST_TitleBlocks	host=30	p.SHEET_WIDTH:d=2.76	p.SHEET_HEIGHT:d=1.95"

    <Fact>
    Public Sub AddSheetsCreatesTheSheetsOfTheListWithTheirTitleBlocksAndNumbers()
        Dim doc = Open(TitleBlock)
        Dim list = Path.Combine(dir, "sheets.csv")
        ' The header names the columns the command reads. Both rows name the family "A1 Sheet"
        ' with its type "A1", and ask for sheets A201 and A301.
        File.WriteAllText(list, "Sheet Name,titleBlockFamily,titleBlockType,Sheet Number" & vbCrLf & "Sections,A1 Sheet,A1,A201" & vbCrLf & "Details,A1 Sheet,A1,A301" & vbCrLf)
        ' The form's file box is filled as a user types a path, and cmdCreate makes the sheets.
        PluginSession.WhenShown("AddSheetsForm", Sub(f)
                                                    PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = list
                                                    Press(f, "cmdCreate")
                                                End Sub)
        Dim output = PluginSession.Run("ZentaDex.AddSheets")
        ' The output reports two sheets created, one for each row.
        Assert.Contains("Created 2 sheets", output)
        ' Sheet 21 is the sample's own A101, so it is left out. What remains are the sheets made
        ' from the list, in the order they were created.
        Dim sheets = Elements(Of ViewSheet)(doc).Where(Function(s) s.Id.IntegerValue <> 21).ToList()
        Assert.Equal({"Sections A201", "Details A301"}, sheets.Select(Function(s) s.Name & " " & s.SheetNumber))
        ' A collector given a sheet's id sees what lies on that sheet. Single requires exactly one
        ' title block instance on each new sheet, and its type must be 31.
        Assert.All(sheets, Sub(s) Assert.Equal(31, New FilteredElementCollector(doc, s.Id).OfCategory(BuiltInCategory.OST_TitleBlocks).WhereElementIsNotElementType().Single().GetTypeId().IntegerValue))
    End Sub

    ''' <summary>
    ''' Adds a section view type (40) and one section (41) at origin (10, -5, 0) looking along -Y.
    ''' Its crop is 24 feet across (-12 to 12) and 13 feet up (-1 to 12), at 1:50, with the far clip
    ''' 30 feet behind the cut.
    ''' </summary>
    Private Const Section As String = "ViewFamilyType	id=40	name=Building Section	x.viewfamily:s=Section" & vbLf &
        "ViewSection	id=41	name=Section A	cat=OST_Views	type=40	x.viewtype:s=Section	x.origin:x=10 -5 0	x.right:x=1 0 0	x.up:x=0 0 1	x.viewdir:x=0 -1 0	x.crop.min:x=-12 -1 0	x.crop.max:x=12 12 30	p.VIEW_SCALE:i=50	p:Far Clipping:i=1	p:Far Clip Offset:d=30"

    <Fact>
    Public Sub AddViewsExportsTheSectionsAndCreatesThePickedOnesAgainFromTheFile()
        Dim doc = Open(Section)
        ' The workbook is written by the export and read back by the import. The second half of
        ' the test reuses it without exporting again.
        Dim list = Path.Combine(dir, "views.xlsx")
        ' The handlers follow the dialog order: export on the first showing, import on the second,
        ' the pick of views between, and cancel to end.
        PluginSession.WhenShown("AddViewsForm", Sub(f)
                                                   PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = list
                                                   Press(f, "cmdViewExport")
                                               End Sub)
        PluginSession.WhenShown("AddViewsForm", Sub(f) Press(f, "cmdViewImport"))
        PluginSession.WhenShown("multipickForm", Sub(f)
                                                    ' Index 0 picks the first listed view, the only one
                                                    ' exported here.
                                                    PluginSession.Ctl(Of ListBox)(f, "lbMulti").SelectedIndex = 0
                                                    Press(f, "cmdOK")
                                                End Sub)
        PluginSession.WhenShown("AddViewsForm", Sub(f) Press(f, "cmdCancel"))
        Dim output = PluginSession.Run("ZentaDex.AddViews")
        Assert.Contains("Exported 1 views", output)
        ' Section 41 is still in the model. Single requires exactly one other section, the one
        ' made from the file.
        Dim made = Elements(Of ViewSection)(doc).Single(Function(v) v.Id.IntegerValue <> 41)
        ' The view made from the file is named "Section A1" and keeps the saved scale of 1:50.
        Assert.Equal("Section A1", made.Name)
        Assert.Equal(50, made.Scale)
        ' Into a model with neither the saved type nor a Building Section: the view is made and keeps its type.
        doc = Open("ViewFamilyType	id=73	name=Wall Section	x.viewfamily:s=Section")
        ' Only the import runs here, so the workbook must still hold the section exported above.
        PluginSession.WhenShown("AddViewsForm", Sub(f)
                                                   PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = list
                                                   Press(f, "cmdViewImport")
                                               End Sub)
        PluginSession.WhenShown("multipickForm", Sub(f)
                                                    PluginSession.Ctl(Of ListBox)(f, "lbMulti").SelectedIndex = 0
                                                    Press(f, "cmdOK")
                                                End Sub)
        PluginSession.WhenShown("AddViewsForm", Sub(f) Press(f, "cmdCancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.AddViews"))
        ' The second model has no section apart from the one made. Its type must be 73, the only
        ' section view type in that model.
        Assert.Equal(73, Elements(Of ViewSection)(doc).Single().GetTypeId().IntegerValue)
    End Sub

    <Fact>
    Public Sub ZoneViewsMakesThePlanOfTheTablesRowForThePickedScopeBox()
        ' Two scope boxes side by side: Zone A spans x 0 to 20 and Zone B x 20 to 40, both 20 deep
        ' and 10 high.
        Dim doc = Open("Element	id=40	name=Zone A	cat=OST_VolumeOfInterest	x.bbmin:x=0 0 0	x.bbmax:x=20 20 10",
                       "Element	id=41	name=Zone B	cat=OST_VolumeOfInterest	x.bbmin:x=20 0 0	x.bbmax:x=40 20 10")
        PluginSession.WhenShown("zoneViewsForm", Sub(f)
                                                    ' Row 41 is Zone B, so the plan made must use that
                                                    ' box.
                                                    PickRows(f, "dgScopeBoxes", 41)
                                                    Press(f, "cmdViewCreate")
                                                End Sub)
        ' The report shown after creating is accepted with cmdOK.
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.zoneViews"))
        ' View 20 is the sample's Level 1 plan. Exactly one other plan must exist.
        Dim made = Elements(Of ViewPlan)(doc).Single(Function(v) v.Id.IntegerValue <> 20)
        ' The new plan's name joins the scope box's name and the level's name with "-".
        Assert.Equal("Zone B-Level 1", made.Name)
        ' The new plan's scope box parameter holds the id of the box picked, 41.
        Assert.Equal(41, made.Parameter(BuiltInParameter.VIEWER_VOLUME_OF_INTEREST_CROP).AsElementId().IntegerValue)
    End Sub

    ''' <summary>
    ''' A second floor plan (50) of type 17 on level 2 at 1:100. Several tests use it as the view
    ''' that receives copies.
    ''' </summary>
    Private Const SecondPlan As String = "ViewPlan	id=50	name=Level 1 - Furniture	cat=OST_Views	type=17	level=2	x.viewtype:s=FloorPlan	p.VIEW_SCALE:i=100"

    <Fact>
    Public Sub DuplicateViewDetailsCopiesTheActiveViewsTextAndLinesToThePickedView()
        ' The active plan 20 owns a text note "North" at (5, 5) and a detail line along x from 0
        ' to 5.
        Dim doc = Open(SecondPlan, "TextNote	id=51	cat=OST_TextNotes	ownerview=20	loc=P 5 5 0 0	x.text:s=North",
                       "DetailLine	id=52	cat=OST_Lines	ownerview=20	loc=C Line 0 0 0 5 0 0")
        PluginSession.WhenShown("dupviewspecForm", Sub(f)
                                                      ' Plan 50 is the target view.
                                                      PickRows(f, "dgv", 50)
                                                      ' Annotation and detailing are ticked. Deleting,
                                                      ' overriding, opening the target and checking
                                                      ' differences are all unticked.
                                                      Check(f, "cbAnn", "cbDet", "-cbDel", "-cbOver", "-cbOpen", "-cbCheckDiff")
                                                      Press(f, "cmdOK")
                                                  End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        ' The output is kept but not checked. The model itself is asserted instead.
        Dim output = PluginSession.Run("ZentaDex.dupviewspec")
        Dim copied = Owned(doc, 50)
        ' Single fails if the note was copied twice or not at all, and it must carry the same
        ' text.
        Assert.Equal("North", copied.OfType(Of TextNote).Single().Text)
        Assert.Single(copied.OfType(Of DetailLine))
        ' The active view keeps its text, line and crop region.
        Assert.Equal(3, Owned(doc, 20).Count)
    End Sub

    ''' <summary>
    ''' Replaces the sample's plan 20 with one whose crop region is on, spanning x -2 to 42 and y -3
    ''' to 23.
    ''' </summary>
    Private Const CroppedPlan As String = "ViewPlan	id=20	name=Level 1	cat=OST_Views	type=17	level=2	x.viewtype:s=FloorPlan	p.VIEW_SCALE:i=100	p.VIEWER_CROP_REGION:i=1	x.crop.min:x=-2 -3 0	x.crop.max:x=42 23 0"

    <Fact>
    Public Sub DuplicateCroppingGivesThePickedViewTheActiveViewsCropAndHidesItsRegion()
        ' Plan 50 starts with its crop region visible, so the later check shows that the command
        ' hid it.
        Dim doc = Open(CroppedPlan, SecondPlan & vbTab & "p.VIEWER_CROP_REGION_VISIBLE:i=1")
        ' One handler serves both showings of the dialog. It tells them apart by whether cbCrop is
        ' already ticked.
        Dim fill = Sub(f As Form)
                       PickRows(f, "dgv", 50)
                       Check(f, "-cbAnnCopy", "-cbOpen")
                       ' rbHidden asks for the copied crop region to be hidden.
                       PluginSession.Ctl(Of RadioButton)(f, "rbHidden").Checked = True
                       ' Ticking "copy crop" shows the list again, of the views that face the same way.
                       If PluginSession.Ctl(Of CheckBox)(f, "cbCrop").Checked Then Press(f, "cmdOK") Else Check(f, "cbCrop")
                   End Sub
        ' The handler is registered twice because ticking cbCrop brings the dialog back. The first
        ' showing ticks it; the second finds it ticked and presses OK.
        PluginSession.WhenShown("dupCropForm", fill)
        PluginSession.WhenShown("dupCropForm", fill)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.dupCrop"))
        Dim copy = DirectCast(doc.GetElement(New ElementId(50)), ViewPlan).CropBox
        ' The copied crop corners equal the active plan's: min (-2, -3) and max (42, 23).
        Assert.Equal({-2.0, -3, 42, 23}, {copy.Min.X, copy.Min.Y, copy.Max.X, copy.Max.Y})
        ' The region is hidden on the copy, as rbHidden asked, yet it still crops.
        Assert.False(DirectCast(doc.GetElement(New ElementId(50)), ViewPlan).CropBoxVisible)
        Assert.True(DirectCast(doc.GetElement(New ElementId(50)), ViewPlan).CropBoxActive)
    End Sub

    ' The 3D view type.
    Private Const ThreeDType As String = "ViewFamilyType	id=61	name=3D View	x.viewfamily:s=ThreeDimensional"
    ''' <summary>
    ''' The Document line makes 3D view 60 active. Its section box is on and spans 0 to 10 in x, 0
    ''' to 20 in y and 0 to 30 in z.
    ''' </summary>
    Private Const ThreeD As String = "Document	title=sample	activeview=60" & vbLf & ThreeDType & vbLf &
        "View3D	id=60	name={3D}	cat=OST_Views	type=61	x.viewtype:s=ThreeD	x.sectionbox:b=1	x.sbox.min:x=0 0 0	x.sbox.max:x=10 20 30"

    Private Shared Function SectionBox(doc As Document) As Double()
        ' Reads the box of view 60 as six bounds: min x, y, z, then max x, y, z. The box's
        ' transform is not applied, so these are its own local values.
        Dim b = DirectCast(doc.GetElement(New ElementId(60)), View3D).GetSectionBox()
        Return {b.Min.X, b.Min.Y, b.Min.Z, b.Max.X, b.Max.Y, b.Max.Z}
    End Function

    <Fact>
    Public Sub GrowAndShrinkSectionBoxMoveEachSideOfTheActive3dViewsBoxByATenth()
        Dim doc = Open(ThreeD)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.growSectBox"))
        ' A tenth of each size is 1, 2 and 3. Growing moves each min down and each max up by that:
        ' x -1 to 11, y -2 to 22, z -3 to 33.
        Assert.Equal({-1.0, -2, -3, 11, 22, 33}, SectionBox(doc))
        ' The model is opened afresh, so shrinking starts from the first box and not from the
        ' grown one.
        doc = Open(ThreeD)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.shrinkSectBox"))
        ' Shrinking moves each side inwards by the same tenths: x 1 to 9, y 2 to 18, z 3 to 27.
        Assert.Equal({1.0, 2, 3, 9, 18, 27}, SectionBox(doc))
    End Sub

    ' Isolate 3D's settings, chosen in its settings dialog as a user does.
    Private Shared Sub Iso3dSettings(percent As String, choice As String)
        PluginSession.WhenShown("iso3dSettingsForm", Sub(f)
                                                        ' rbPercent makes the border a percentage, taken
                                                        ' from tbPercent.
                                                        PluginSession.Ctl(Of RadioButton)(f, "rbPercent").Checked = True
                                                        PluginSession.Ctl(Of TextBox)(f, "tbPercent").Text = percent
                                                        ' The choice names a radio button, rbIsolate or
                                                        ' rbReverse in the tests here.
                                                        PluginSession.Ctl(Of RadioButton)(f, choice).Checked = True
                                                        Press(f, "cmdOK")
                                                    End Sub)
        ' The settings command runs apart from the isolation. Isolate3d, run after it, works with
        ' the settings chosen here.
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.iso3dSettings"))
    End Sub

    <Fact>
    Public Sub Isolate3dBoxesThePickedRoomsInANew3dViewWithTheBorderAndIsolationOfItsSettings()
        Dim doc = Open(ThreeDType)
        ' A 5 percent border, isolating what is picked.
        Iso3dSettings("5", "rbIsolate")
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.Isolate3d"))
        ' Isolate3d leaves the view it makes as the active view, so that view is read from
        ' ActiveView.
        Dim v = DirectCast(doc.ActiveView, View3D)
        Assert.StartsWith("tmp3d-", v.Name)
        ' Rooms 101 and 102 span 40 by 20 feet: 5% of that on each side.
        Dim b = v.GetSectionBox()
        ' Trace: 5% of 40 is 2 and 5% of 20 is 1, so x runs from -2 to 42 and y from -1 to 21.
        Assert.Equal({-2.0, -1, 42, 21}, {b.Min.X, b.Min.Y, b.Max.X, b.Max.Y})
        ' Only elements of model categories are compared, so annotation and the view's own parts
        ' don't count. Ids 14 and 15 must be the only ones, sorted.
        Assert.Equal({14, 15}, New FilteredElementCollector(doc, v.Id).WhereElementIsNotElementType().Where(Function(e) e.Category IsNot Nothing AndAlso e.Category.CategoryType = CategoryType.Model).Select(Function(e) e.Id.IntegerValue).OrderBy(Function(i) i))
    End Sub

    <Fact>
    Public Sub LevelIsolatorMakesA3dViewShowingOnlyWhatHangsOnThePickedLevel()
        Dim doc = Open(ThreeDType)
        ' Two list dialogs come in turn: the first is the pick of the level, the second the
        ' report, accepted.
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickFromList(f, "Level 1"))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.levelisolator"))
        ' The new view is found by its name, "Isolated-" followed by the level's name.
        Dim v = Elements(Of View3D)(doc).Single(Function(x) x.Name = "Isolated-Level 1")
        ' All non-type elements visible in the new view, by id. Only ids below 17 are compared
        ' next.
        Dim shown = New FilteredElementCollector(doc, v.Id).WhereElementIsNotElementType().Select(Function(e) e.Id.IntegerValue).ToList()
        ' Level 1, its walls, doors and rooms; not level 2 nor room 201 on it.
        Assert.Equal({2, 5, 6, 7, 8, 9, 12, 13, 14, 15}, shown.Where(Function(i) i < 17))
    End Sub

    <Fact>
    Public Sub ViewTo3dBoxesTheActivePlansCropBetweenItsBottomAndCutPlanes()
        ' Adds to the cropped plan a view range with its cut plane at 4 and its bottom clip at -1.
        Dim doc = Open(ThreeDType, CroppedPlan & vbTab & "x.viewrange:s=o.CutPlane=d4;o.BottomClipPlane=d-1")
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.viewTo3d"))
        Dim v = DirectCast(doc.ActiveView, View3D)
        Assert.StartsWith("tmp3d-", v.Name)
        Dim b = v.GetSectionBox()
        ' Trace: x and y come from the crop (-2 to 42, -3 to 23), and z runs from the bottom plane
        ' -1 up to the cut plane 4.
        Assert.Equal({-2.0, -3, -1, 42, 23, 4}, {b.Min.X, b.Min.Y, b.Min.Z, b.Max.X, b.Max.Y, b.Max.Z})
    End Sub

    <Fact>
    Public Sub Explode3dDisplacesEachLevelsElementsByItsElevationTimesTheFactor()
        Dim doc = Open(ThreeD)
        ' The factor mode is chosen, and the factor is typed as "2".
        PluginSession.WhenShown("explode3DForm", Sub(f)
                                                    PluginSession.Ctl(Of RadioButton)(f, "rbFactor").Checked = True
                                                    PluginSession.Ctl(Of TextBox)(f, "tbFactor").Text = "2"
                                                    Press(f, "cmdOK")
                                                End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.explode3D"))
        ' Level 1 at 0 stays; room 201 on level 2 at 10 feet rises by 20, in the 3D view only.
        Assert.Equal({"ownerview=60	x.displaced:E=5 6 7 8 9 12 13 14 15	x.displacement:x=0 0 0", "ownerview=60	x.displaced:E=16	x.displacement:x=0 0 20"},
                     Saved(doc, "DisplacementElement").Select(Function(l) l.Substring(l.IndexOf("ownerview"))))
    End Sub

    <Fact>
    Public Sub ReferenceCalloutsMarkTheActivePlansPickedDependentViewsOnIt()
        ' View 70 is a dependent of plan 20 (its primary is 20), cropped to the east half: x 20 to
        ' 40 and y 0 to 20.
        Dim doc = Open("ViewPlan	id=70	name=Level 1 - East	cat=OST_Views	type=17	level=2	x.viewtype:s=FloorPlan	x.primary:e=20	p.VIEWER_CROP_REGION:i=1	x.crop.min:x=20 0 0	x.crop.max:x=40 20 0	p.VIEW_SCALE:i=100")
        ' The first list picks the dependent view by name. The second, the report, is accepted.
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickFromList(f, "Level 1 - East"))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.refcallouts"))
        ' Plan 20 must carry exactly one reference callout.
        Dim callout = DirectCast(doc.GetElement(New ElementId(20)), Autodesk.Revit.DB.View).GetReferenceCallouts().Single()
        ' The callout refers back to the dependent view 70.
        Assert.Equal(70, ReferenceableViewUtils.GetReferencedViewId(doc, callout).IntegerValue)
        ' The callout outlines the dependent view's crop.
        Dim shape = Autodesk.Revit.DB.View.GetCropRegionShapeManagerForReferenceCallout(doc, callout).GetCropShape().Single()
        ' The start point of each curve of the callout's crop, in order: the four corners of view
        ' 70's crop at z 0, counter-clockwise from (20, 0, 0).
        Assert.Equal("(20, 0, 0) (40, 0, 0) (40, 20, 0) (20, 20, 0)", String.Join(" ", shape.Select(Function(c) c.GetEndPoint(0).ToString())))
    End Sub

    <Fact>
    Public Sub PlaceElevationsPutsThePickedUnplacedViewsOnANewSheet()
        Dim doc = Open(TitleBlock, Section)
        PluginSession.WhenShown("placeElevsForm", Sub(f)
                                                     ' Row 41 is the section, picked from the grid of
                                                     ' views not yet on a sheet.
                                                     PickRows(f, "dgrid", 41)
                                                     ' The prefix, the start number 1 and an empty suffix
                                                     ' name the new sheet "Sections 1".
                                                     PluginSession.Ctl(Of TextBox)(f, "tbShtNamePrefix").Text = "Sections "
                                                     PluginSession.Ctl(Of TextBox)(f, "tbStartNo").Text = "1"
                                                     PluginSession.Ctl(Of TextBox)(f, "tbSheetNameSuffix").Text = ""
                                                     PluginSession.Ctl(Of RadioButton)(f, "rbAutoInc").Checked = True
                                                     ' Button1 is the button that places the views; its
                                                     ' name is used as it stands.
                                                     Press(f, "Button1")
                                                 End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.placeElevsNew"))
        ' The new sheet is found by its name.
        Dim sheet = Elements(Of ViewSheet)(doc).Single(Function(s) s.Name = "Sections 1")
        ' The sheet must carry exactly one viewport, and it must show section 41.
        Dim vp = DirectCast(doc.GetElement(sheet.GetAllViewports().Single()), Viewport)
        Assert.Equal(41, vp.ViewId.IntegerValue)
        ' The viewport's type id must be 78.
        Assert.Equal(78, vp.GetTypeId().IntegerValue)
        ' The section (24 by 13 feet at 1:50) sits at the top left of the 2.76 by 1.95 sheet, inside a border of 5% of
        ' its width, less the layout's margin.
        Dim box = vp.GetBoxOutline()
        ' Trace: the 24 by 13 foot crop at 1:50 is 0.48 by 0.26 on paper, and 0.618 − 0.138 =
        ' 0.48, 1.792 − 1.532 = 0.26. The left edge 0.138 is 5% of 2.76. The top, 1.792, lies 0.02
        ' below 1.95 − 0.138 = 1.812. Values are rounded to three places.
        Assert.Equal({0.138, 1.532, 0.618, 1.792}, {box.MinimumPoint.X, box.MinimumPoint.Y, box.MaximumPoint.X, box.MaximumPoint.Y}.Select(Function(d) Math.Round(d, 3)))
    End Sub

    <Fact>
    Public Sub ViewportOutlineGivesTheCropBoundaryOfThePickedViewsTheLineWeightAsked()
        ' Plan 50 with its crop region visible, and element 91, owned by plan 50 and named after
        ' it, whose override is read at the end.
        Dim doc = Open(SecondPlan & vbTab & "p.VIEWER_CROP_REGION_VISIBLE:i=1", "Element	id=91	name=Level 1 - Furniture	cat=OST_Views	ownerview=50")
        PluginSession.WhenShown("InputLineForm", Sub(f)
                                                    ' The line weight asked for is 6.
                                                    PluginSession.Ctl(Of NumericUpDown)(f, "NumericUpDown1").Value = 6
                                                    Press(f, "cmdOK")
                                                End Sub)
        ' The first list picks plan 50 by name. The second, the report, is accepted.
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickFromList(f, "Level 1 - Furniture"))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.viewportOutline"))
        ' The override is read in view 50 on element 91, and its projection line weight must be 6.
        Assert.Equal(6, DirectCast(doc.GetElement(New ElementId(50)), Autodesk.Revit.DB.View).GetElementOverrides(New ElementId(91)).ProjectionLineWeight)
    End Sub

    <Fact>
    Public Sub GoToSheetOpensTheSheetOfTheActiveViewAndSelectsItsViewport()
        ' With no lines added, the sample is used as it is, with plan 20 active.
        Dim doc = Open()
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.goToSheet"))
        ' The active view becomes sheet A101 (21), the one showing plan 20.
        Assert.Equal(21, doc.ActiveView.Id.IntegerValue)
        ' The selection is exactly viewport 23, through which the sheet shows plan 20.
        Assert.Equal({23}, New UIDocument(doc).Selection.GetElementIds().Select(Function(i) i.IntegerValue))
    End Sub

    <Fact>
    Public Sub GetOverriddenElementsSelectsAndIsolatesTheElementsWithOverridesInTheActiveView()
        ' Replaces plan 20 with one that gives element 5 a projection line weight override.
        Dim doc = Open("ViewPlan	id=20	name=Level 1	cat=OST_Views	type=17	level=2	x.viewtype:s=FloorPlan	p.VIEW_SCALE:i=100	x.ovr.e.5:s=projlineweight=i5")
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.getOverriddenElements"))
        ' Element 5, the only one with an override, is selected.
        Assert.Equal({5}, New UIDocument(doc).Selection.GetElementIds().Select(Function(i) i.IntegerValue))
        ' A collector on view 20 sees element 5 alone, so the rest are isolated away.
        Assert.Equal({5}, New FilteredElementCollector(doc, New ElementId(20)).ToElementIds().Select(Function(i) i.IntegerValue))
    End Sub

    Private Shared Function ShownIn(doc As Document, view As Integer, cat As BuiltInCategory) As Integer
        ' Counts the non-type elements of one category that view can see. The visibility tests use
        ' it to tell what a set hides.
        Return New FilteredElementCollector(doc, New ElementId(view)).OfCategory(cat).WhereElementIsNotElementType().ToElementIds().Count
    End Function

    ' The visibility dialog: set number, name, isolate or not, the one category ticked, then the button pressed.
    Private Shared Sub FillVisibilitySet(f As Form, number As Integer, name As String, isolate As Boolean, category As String, button As String)
        ' The set's number is the one in its command's name, so set 4 is later toggled by
        ' ZentaDex.v4.
        PluginSession.Ctl(Of NumericUpDown)(f, "nsVisGrp").Value = number
        PluginSession.Ctl(Of TextBox)(f, "tbSetName").Text = name
        PluginSession.Ctl(Of CheckBox)(f, "cbIsolate").Checked = isolate
        ' Every top-level node in the list of chosen categories is unticked, so only the category
        ' ticked below makes the set.
        For Each n As TreeNode In PluginSession.Ctl(Of TreeView)(f, "tvSelected").Nodes
            n.Checked = False
        Next
        ' Single needs exactly one top-level node with this text. Child nodes are not searched.
        PluginSession.Ctl(Of TreeView)(f, "tvAll").Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = category).Checked = True
        ' The button is cmdSetVis or cmdOK, as the caller chooses.
        Press(f, button)
    End Sub

    <Fact>
    Public Sub VisibilitySetsAreChosenInTheirDialogAndEachButtonTogglesItsSetInTheActiveView()
        Dim doc = Open()
        ' Set 4, named "Walls", not isolating, holds the Walls category and is saved with
        ' cmdSetVis.
        PluginSession.WhenShown("visibilityForm", Sub(f) FillVisibilitySet(f, 4, "Walls", False, "Walls", "cmdSetVis"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.Visibility"))
        ' After Visibility, plan 20 shows no walls but keeps its two doors.
        Assert.Equal(0, ShownIn(doc, 20, BuiltInCategory.OST_Walls))
        Assert.Equal(2, ShownIn(doc, 20, BuiltInCategory.OST_Doors))
        ' The set's own button command toggles it: run again, it shows all five walls once more.
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.v4"))
        Assert.Equal(5, ShownIn(doc, 20, BuiltInCategory.OST_Walls))
    End Sub

    ' Sheet A101 active, with its title block and a legend picked on it; sheet A102 with the same title block.
    Private Const Sheets As String = "Document	title=sample	activeview=21" & vbLf & TitleBlock & vbLf &
        "FamilyInstance	id=32	name=A1	cat=OST_TitleBlocks	type=31	ownerview=21	loc=P 0 0 0 0" & vbLf &
        "View	id=95	name=Legend 1	cat=OST_Views	x.viewtype:s=Legend	p.VIEW_SCALE:i=50" & vbLf &
        "DetailLine	id=94	cat=OST_Lines	ownerview=95	loc=C Line 0 0 0 10 5 0" & vbLf &
        "Viewport	id=96	name=	cat=OST_Viewports	host=95	ownerview=21	loc=P 2.5 0.5 0 0	sel=1" & vbLf &
        "ViewSheet	id=97	name=Second Floor Plan	cat=OST_Sheets	x.viewtype:s=DrawingSheet	p.SHEET_NUMBER@Sheet Number:s=A102" & vbLf &
        "FamilyInstance	id=98	name=A1	cat=OST_TitleBlocks	type=31	ownerview=97	loc=P 0 0 0 0"

    <Fact>
    Public Sub SheetManagerCopiesThePickedLegendToTheChosenSheetsInTheSamePlace()
        Dim doc = Open(Sheets)
        ' The first showing picks the legend. Its viewport 96 is selected in the model (sel=1).
        PluginSession.WhenShown("copyLegendForm", Sub(f) Press(f, "cmdSelectLeg"))
        ' The dialog returns after the legend is picked, and sheets are chosen on this second
        ' showing.
        PluginSession.WhenShown("copyLegendForm", Sub(f)
                                                     Dim g = PluginSession.Ctl(Of DataGridView)(f, "dgSheets")
                                                     ' The selection is cleared first, so only the A102
                                                     ' row is chosen.
                                                     g.ClearSelection()
                                                     ' Column 1 holds the sheet number. Single needs
                                                     ' exactly one A102 row.
                                                     g.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells(1).Value) = "A102").Selected = True
                                                     Check(f, "cbPlaceNew")
                                                     Press(f, "cmdCopyLeg")
                                                 End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.copyLegend"))
        ' Sheet 97 must hold exactly one viewport after the copy.
        Dim copy = DirectCast(doc.GetElement(DirectCast(doc.GetElement(New ElementId(97)), ViewSheet).GetAllViewports().Single()), Viewport)
        ' That viewport shows legend 95.
        Assert.Equal(95, copy.ViewId.IntegerValue)
        ' Its centre matches viewport 96's place on sheet 21, (2.5, 0.5).
        Assert.True(copy.GetBoxCenter().IsAlmostEqualTo(New XYZ(2.5, 0.5, 0)))
    End Sub

    <Fact>
    Public Sub SheetManagerRecreateElevationsReplacesTheSheetsSectionByACopyWithItsDetailing()
        ' Section 41 is placed on sheet 21 through viewport 99 and carries a text note "Note".
        Dim doc = Open(Sheets, Section, "Viewport	id=99	name=	cat=OST_Viewports	host=41	ownerview=21	loc=P 1.5 1 0 0",
                       "TextNote	id=100	cat=OST_TextNotes	ownerview=41	loc=P 5 0 5 0	x.text:s=Note")
        ' The dialogs come in turn: the sheet manager's duplicate button, the copy dialog's
        ' recreate, the report, then the manager closed with cancel.
        PluginSession.WhenShown("copyLegendForm", Sub(f) Press(f, "cmdDuplicate"))
        PluginSession.WhenShown("viewCopyForm", Sub(f) Press(f, "cmdRecreate"))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        PluginSession.WhenShown("copyLegendForm", Sub(f) Press(f, "cmdCancel"))
        ' The output is not checked here. The model is asserted instead.
        PluginSession.Run("ZentaDex.copyLegend")
        ' The original section 41 no longer exists.
        Assert.Null(doc.GetElement(New ElementId(41)))
        ' Sheet 21 must have exactly one viewport showing a section, the replacement.
        Dim port = DirectCast(doc.GetElement(New ElementId(21)), ViewSheet).GetAllViewports().Select(Function(p) DirectCast(doc.GetElement(p), Viewport)).Single(Function(p) TypeOf doc.GetElement(p.ViewId) Is ViewSection)
        ' The replacement carries the old name.
        Assert.Equal("Section A", doc.GetElement(port.ViewId).Name)
        ' The note was copied into the replacement as its detailing.
        Assert.Single(Owned(doc, port.ViewId.IntegerValue).OfType(Of TextNote))
    End Sub

    <Fact>
    Public Sub SheetManagerDuplicateSheetWithDetailingCopiesItsDraftingViewWithItsNotes()
        ' Drafting view 101 sits on sheet 21 with a note, and plan 20 now uses template 120 at
        ' 1:100.
        Dim doc = Open(Sheets, "ViewDrafting	id=101	name=Detail 1	cat=OST_Views	type=74	x.viewtype:s=DraftingView	p.VIEW_SCALE:i=10",
                       "Viewport	id=99	name=	cat=OST_Viewports	host=101	ownerview=21	loc=P 1.5 1 0 0",
                       "TextNote	id=100	cat=OST_TextNotes	ownerview=101	loc=P 1 1 0 0	x.text:s=Note",
                       "ViewPlan	id=120	name=Plan Template	cat=OST_Views	type=17	x.viewtype:s=FloorPlan	x.template:b=1	p.VIEW_SCALE:i=100",
                       "ViewPlan	id=20	name=Level 1	cat=OST_Views	type=17	level=2	x.viewtype:s=FloorPlan	p.VIEW_SCALE:i=100	p.VIEW_TEMPLATE:e=120")
        PluginSession.WhenShown("copyLegendForm", Sub(f) Press(f, "cmdDuplicate"))
        PluginSession.WhenShown("viewCopyForm", Sub(f)
                                                   ' With detailing.
                                                   Check(f, "cbWithDetail")
                                                   ' A scale factor of 2.
                                                   PluginSession.Ctl(Of TextBox)(f, "tbScale").Text = "2"
                                                   Press(f, "cmdOK")
                                               End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        PluginSession.WhenShown("copyLegendForm", Sub(f) Press(f, "cmdCancel"))
        PluginSession.Run("ZentaDex.copyLegend")
        ' Exactly one drafting view besides 101 must exist: the copy.
        Dim copy = Elements(Of ViewDrafting)(doc).Single(Function(v) v.Id.IntegerValue <> 101)
        ' The copy owns one note, as 101 does.
        Assert.Single(Owned(doc, copy.Id.IntegerValue).OfType(Of TextNote))
        ' The legend is shared with the first sheet, and keeps its scale.
        Assert.Equal(50, DirectCast(doc.GetElement(New ElementId(95)), Autodesk.Revit.DB.View).Scale)
        ' The plan's template sets its scale: twice as large on the sheet is a template at 1:50, which its copy takes.
        Dim scaled = Elements(Of ViewPlan)(doc).Single(Function(v) v.Name = "Plan Template-Scaled-50")
        ' Trace: template 120 is at 1:100 and the factor is 2, so 100 / 2 = 50. The new template
        ' has scale 50, and the one plan that is neither a template nor view 20, the copy, uses
        ' it.
        Assert.Equal({50, scaled.Id.IntegerValue}, {scaled.Scale, Elements(Of ViewPlan)(doc).Single(Function(v) Not v.IsTemplate AndAlso v.Id.IntegerValue <> 20).ViewTemplateId.IntegerValue})
    End Sub

    <Fact>
    Public Sub SheetManagerDuplicatesASheetWithoutTitleBlockOntoTheChosenOne()
        ' Opened from the session with no lines added, so the sheet shown is the sample's own
        ' "Ground Floor Plan".
        Dim doc = PluginSession.Open()
        PluginSession.WhenShown("copyLegendForm", Sub(f) Press(f, "cmdMultiDuplicate"))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickFromList(f, "Ground Floor Plan"))
        PluginSession.WhenShown("viewCopyForm", Sub(f)
                                                   ' The title block is chosen by its "family:type"
                                                   ' text. SelectedItem takes effect only if that text
                                                   ' is an item of the list.
                                                   PluginSession.Ctl(Of ComboBox)(f, "lbTblock").SelectedItem = "A1 metric:A1"
                                                   ' A scale of 1, so the views keep their size.
                                                   PluginSession.Ctl(Of TextBox)(f, "tbScale").Text = "1"
                                                   Press(f, "cmdOK")
                                               End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        PluginSession.WhenShown("copyLegendForm", Sub(f) Press(f, "cmdCancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.copyLegend"))
        ' The sheet had no title block to measure from: its viewport keeps its place on the new one.
        Dim copy = Elements(Of ViewSheet)(doc).Single(Function(s) s.Id.IntegerValue <> 21)
        ' The copy's one viewport is centred at (1.4, 0.9), where the command leaves it when there
        ' is no title block to measure from.
        Assert.True(DirectCast(doc.GetElement(copy.GetAllViewports().Single()), Viewport).GetBoxCenter().IsAlmostEqualTo(New XYZ(1.4, 0.9, 0)))
    End Sub

    <Fact>
    Public Sub SheetManagerRecreateElevationsStopsAtASheetWithoutTitleBlock()
        PluginSession.Open()
        PluginSession.WhenShown("copyLegendForm", Sub(f) Press(f, "cmdMultiDuplicate"))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickFromList(f, "Ground Floor Plan"))
        PluginSession.WhenShown("viewCopyForm", Sub(f)
                                                   PluginSession.Ctl(Of ComboBox)(f, "lbTblock").SelectedItem = "A1 metric:A1"
                                                   ' cmdRecreate is pressed instead of cmdOK. The
                                                   ' command must still end with "Succeeded".
                                                   Press(f, "cmdRecreate")
                                               End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        PluginSession.WhenShown("copyLegendForm", Sub(f) Press(f, "cmdCancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.copyLegend"))
    End Sub

    <Fact>
    Public Sub SheetManagerLabelsStopWhereTheActiveViewIsNoSheet()
        PluginSession.Open()
        PluginSession.WhenShown("copyLegendForm", Sub(f) Press(f, "cmdLabels"))
        ' cmdSheet asks for labels on the sheet while plan 20, not a sheet, is active. The command
        ' must still end with "Succeeded".
        PluginSession.WhenShown("vportLabelForm", Sub(f) Press(f, "cmdSheet"))
        PluginSession.WhenShown("copyLegendForm", Sub(f) Press(f, "cmdCancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.copyLegend"))
    End Sub

    <Fact>
    Public Sub ViewFilterManagerCountsEachFiltersViewsAndTemplatesAndDeletesThePickedFilters()
        ' Filter 110 is applied by plan 20, by template 120, and by plan 50, which also uses
        ' template 120. Filter 111 is applied by none.
        Dim doc = Open("ParameterFilterElement	id=110	name=Fire Walls	x.categories:E=-2100072", "ParameterFilterElement	id=111	name=Unused	x.categories:E=-2100072",
                       "ViewPlan	id=20	name=Level 1	cat=OST_Views	type=17	level=2	x.viewtype:s=FloorPlan	p.VIEW_SCALE:i=100	x.filters:E=110",
                       "ViewPlan	id=120	name=Plan Template	cat=OST_Views	type=17	x.viewtype:s=FloorPlan	x.template:b=1	x.filters:E=110",
                       SecondPlan & vbTab & "p.VIEW_TEMPLATE:e=120" & vbTab & "x.filters:E=110")
        Dim before As List(Of String) = Nothing, after As List(Of String) = Nothing
        PluginSession.WhenShown("viewFilterManagerForm", Sub(f)
                                                            ' The counts are read before anything is deleted.
                                                            before = Rows(f, "dgv")
                                                            ' Filter 110 is picked by its id in the first cell.
                                                            PickRows(f, "dgv", 110)
                                                            Press(f, "cmdDelete")
                                                        End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        ' The manager is shown again after the delete, and its rows are read once more.
        PluginSession.WhenShown("viewFilterManagerForm", Sub(f)
                                                            after = Rows(f, "dgv")
                                                            Press(f, "cmdCancel")
                                                        End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.viewFilterManager"))
        ' Id, name, templates, views under a template, views of their own, views in all.
        Assert.Equal({"110|Fire Walls|1|1|1|2", "111|Unused|0|0|0|0"}, before)
        ' Only 111 is left in the list.
        Assert.Equal({"111|Unused|0|0|0|0"}, after)
        ' The deleted filter no longer exists in the model.
        Assert.Null(doc.GetElement(New ElementId(110)))
        ' The deleted filter has left the views and the template that applied it.
        Assert.Empty(Elements(Of Autodesk.Revit.DB.View)(doc).SelectMany(Function(v) v.GetFilters()))
    End Sub

    <Fact>
    Public Sub ViewTemplateComparerListsTheSettingsThatTwoTemplatesControlDifferently()
        ' The two templates differ in detail level (1 against 3) and scale (100 against 50), and
        ' share the description "Plans".
        Open("ViewPlan	id=120	name=Plan Coarse	cat=OST_Views	type=17	x.viewtype:s=FloorPlan	x.template:b=1	p.VIEW_DETAIL_LEVEL:i=1	p.VIEW_DESCRIPTION:s=Plans	p.VIEW_SCALE:i=100",
             "ViewPlan	id=121	name=Plan Fine	cat=OST_Views	type=17	x.viewtype:s=FloorPlan	x.template:b=1	p.VIEW_DETAIL_LEVEL:i=3	p.VIEW_DESCRIPTION:s=Plans	p.VIEW_SCALE:i=50")
        Dim log As List(Of String) = Nothing
        ' Both templates are picked in one list.
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickFromList(f, "Plan Coarse", "Plan Fine"))
        ' The second list is the comparison log, read before it is accepted.
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                       log = Rows(f, "DataGridView")
                                                       Press(f, "cmdOK")
                                                   End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.viewTemplateComparer"))
        ' The first row holds the heading and both names. Its last cell is empty, hence the
        ' trailing "|".
        Assert.Equal("Comparing|Plan Coarse|Plan Fine|", log(0))
        ' The detail level and scale differ; the description, the same in both, is not listed.
        Assert.Equal({"View Detail Level|Differs|1|3", "View Scale|Differs|100|50"}, log.Where(Function(l) l.Contains("Differs")))
    End Sub

    <Fact>
    Public Sub WorksetViewCreatorMakesA3dViewForEachWorksetWithTheOthersHidden()
        ' A workshared Document line with worksets Shell (1) and Interiors (2). It has no id, so
        ' Open appends it.
        Dim doc = Open("Document	title=sample	activeview=20	x.workshared:b=1	x.workset.1:s=Shell	x.workset.2:s=Interiors", ThreeDType)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.worksetViewCreator"))
        ' ToDictionary throws if two views share a name, so each workset's view name must be
        ' unique.
        Dim views = Elements(Of View3D)(doc).ToDictionary(Function(v) v.Name)
        ' One view per workset, compared in name order.
        Assert.Equal({"Workset-Interiors", "Workset-Shell"}, views.Keys.OrderBy(Function(n) n))
        ' Each view shows its own workset and hides the other.
        Assert.Equal({False, True}, {views("Workset-Shell").IsWorksetVisible(New WorksetId(2)), views("Workset-Shell").IsWorksetVisible(New WorksetId(1))})
        Assert.Equal({False, True}, {views("Workset-Interiors").IsWorksetVisible(New WorksetId(1)), views("Workset-Interiors").IsWorksetVisible(New WorksetId(2))})
    End Sub

    ' One workset double-clicked in the health check: its view too hides the other workset.
    <Fact>
    Public Sub WorksetViewCreatorHidesTheOtherWorksetsInTheViewOfOneWorkset()
        Dim doc = Open("Document	title=sample	activeview=20	x.workshared:b=1	x.workset.1:s=Shell	x.workset.2:s=Interiors", ThreeDType)
        PluginSession.WhenShown("healthCheckForm", Sub(f)
                                                        Dim grid = PluginSession.Ctl(Of DataGridView)(f, "dgSummary")
                                                        ' The first cell whose value equals "Shell" becomes
                                                        ' current. Calling Equals on the literal also copes
                                                        ' with cells whose value is null.
                                                        grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)()).First(Function(c) "Shell".Equals(c.Value))
                                                        ' OnCellContentDoubleClick is protected, so
                                                        ' reflection calls it to raise
                                                        ' CellContentDoubleClick as a real double-click
                                                        ' does, for the current cell's column and row.
                                                        GetType(DataGridView).GetMethod("OnCellContentDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(grid, {New DataGridViewCellEventArgs(grid.CurrentCell.ColumnIndex, grid.CurrentCell.RowIndex)})
                                                        ' The form is closed once the handler has run, so
                                                        ' the command can end.
                                                        f.Close()
                                                    End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.healthCheck"))
        Dim shell = Elements(Of View3D)(doc).Single(Function(v) v.Name = "Workset-Shell")
        ' The Shell view shows workset 1 and hides workset 2.
        Assert.Equal({True, False}, {shell.IsWorksetVisible(New WorksetId(1)), shell.IsWorksetVisible(New WorksetId(2))})
    End Sub

    ' Walls 5 and 6 are "Shell", wall 9 "Core"; the 3D view hides walls that are not "Shell" through one filter.
    Private Const WallComments As String = "Wall	id=5	name=Generic - 200mm	cat=OST_Walls	type=4	level=2	loc=C Line 0 0 0 40 0 0	p:Unconnected Height:d=10	p.ALL_MODEL_INSTANCE_COMMENTS:s=Shell" & vbLf &
        "Wall	id=6	name=Generic - 200mm	cat=OST_Walls	type=4	level=2	loc=C Line 40 0 0 40 20 0	p:Unconnected Height:d=10	p.ALL_MODEL_INSTANCE_COMMENTS:s=Shell" & vbLf &
        "Wall	id=9	name=Generic - 200mm	cat=OST_Walls	type=4	level=2	loc=C Line 20 0 0 20 20 0	p:Unconnected Height:d=10	p.ALL_MODEL_INSTANCE_COMMENTS:s=Core"

    <Fact>
    Public Sub ParameterViewCreatorMakesA3dViewForEachValueOfTheFiltersParameter()
        ' Filter 110 is added to view 60 with its visibility off, and the walls are given their
        ' comments.
        Dim doc = Open(ThreeD & vbTab & "x.filters:E=110" & vbTab & "x.fvis.110:b=0", WallComments,
                       "ParameterFilterElement	id=110	name=Not Shell	x.categories:E=-2100072	x.filter:s=and 1 param 0 1 not str FilterStringEquals -1100001 0 Shell")
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        ' The command makes one view per value of the filter's parameter.
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.parameterViewCreator"))
        ' Each view shows only the walls of its value.
        For Each value In {"Core 9", "Shell 5,6"}.Select(Function(x) x.Split(" "c))
            ' The view's name joins the parameter, the value and the category with "-".
            Dim v = Elements(Of View3D)(doc).Single(Function(x) x.Name = "All Model Instance Comments-" & value(0) & "-Walls")
            ' Each new view must carry exactly one filter.
            Dim filter = doc.GetElement(v.GetFilters().Single())
            Assert.Equal("NOT-All Model Instance Comments-" & value(0) & " Walls", filter.Name)
            ' The filter is hidden in its view, so what it catches is not drawn.
            Assert.False(v.GetFilterVisibility(filter.Id))
            ' The visible walls are joined by commas in collector order, so 5 must come before 6.
            Assert.Equal(value(1), String.Join(",", New FilteredElementCollector(doc, v.Id).OfCategory(BuiltInCategory.OST_Walls).ToElementIds().Select(Function(i) i.IntegerValue)))
        Next
    End Sub

    <Fact>
    Public Sub InPlaceFamilyViewCreatorShowsOnlyTheInPlaceFamiliesInItsCheckView()
        ' In-place family 130, its symbol 131 and one instance 132 at (5, 5) on level 2.
        Dim doc = Open(ThreeDType, "Family	id=130	name=Reception Desk	x.familycategory:e=-2100025	x.inplace:b=1", "FamilySymbol	id=131	name=Reception Desk	cat=OST_GenericModel	host=130",
                       "FamilyInstance	id=132	name=Reception Desk	cat=OST_GenericModel	type=131	level=2	loc=P 5 5 0 0")
        ' The output counts one in-place family.
        Assert.Contains("Found 1 InPlace Families", PluginSession.Run("ZentaDex.inplacefamViewCreator"))
        Dim v = Elements(Of View3D)(doc).Single(Function(x) x.Name = "InPlaceFamilies-Check")
        ' The desk only: walls, rooms and the doors of a loaded family are hidden.
        Assert.Equal({132}, New FilteredElementCollector(doc, v.Id).WhereElementIsNotElementType().ToElementIds().Select(Function(i) i.IntegerValue))
    End Sub

    <Fact>
    Public Sub ForeBackSendsTheViewsImportedDrawingsToTheBackgroundAndLeavesModelImports()
        ' Import 140 is owned by plan 20; import 142 has no owner view. Both start in the
        ' foreground (0).
        Dim doc = Open("ElementType	id=141	name=survey.dwg", "ImportInstance	id=140	name=survey.dwg	type=141	ownerview=20	p.IMPORT_BACKGROUND:i=0",
                       "ImportInstance	id=142	name=survey.dwg	type=141	p.IMPORT_BACKGROUND:i=0")
        PluginSession.WhenShown("foreBackForm", Sub(f)
                                                   ' rbAll widens the scope beyond the active view.
                                                   PluginSession.Ctl(Of RadioButton)(f, "rbAll").Checked = True
                                                   ' cmdBack sends imports to the background.
                                                   Press(f, "cmdBack")
                                               End Sub)
        ' The report's Apply keeps the change.
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.foreback"))
        ' 140 is now 1, in the background. 142, a model import, stays at 0.
        Assert.Equal({1, 0}, {140, 142}.Select(Function(i) doc.GetElement(New ElementId(i)).Parameter(BuiltInParameter.IMPORT_BACKGROUND).AsInteger()))
    End Sub

    <Fact>
    Public Sub FindItemViewsListsTheViewsHoldingThePickedItemsTypeAndGoesToTheOneChosen()
        ' The TextType constant, declared further down, gives type 150. Note 51 lies in plan 20
        ' and is selected; notes 152 and 153 lie in plan 50.
        Dim doc = Open(SecondPlan, TextType,
                       "TextNote	id=51	cat=OST_TextNotes	type=150	ownerview=20	loc=P 5 5 0 0	x.text:s=North	sel=1",
                       "TextNote	id=152	cat=OST_TextNotes	type=150	ownerview=50	loc=P 5 5 0 0	x.text:s=Store",
                       "TextNote	id=153	cat=OST_TextNotes	type=150	ownerview=50	loc=P 9 5 0 0	x.text:s=Desk")
        Dim found As List(Of String) = Nothing
        ' One dialog both lists the views and picks: its rows are read first, then plan 50 is
        ' picked.
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                       found = Rows(f, "DataGridView")
                                                       PickFromList(f, "Level 1 - Furniture")
                                                   End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.findItemViews"))
        ' Each row gives the view's name, its id, the count of items and their ids joined by ":".
        Assert.Equal({"Level 1|20|1|51", "Level 1 - Furniture|50|2|152:153"}, found)
        ' Plan 50, the one picked, becomes active.
        Assert.Equal(50, doc.ActiveView.Id.IntegerValue)
        ' Its two notes are selected.
        Assert.Equal({152, 153}, New UIDocument(doc).Selection.GetElementIds().Select(Function(i) i.IntegerValue))
    End Sub

    ''' <summary>
    ''' A solid fill pattern (170), used by the scheme entries.
    ''' </summary>
    Private Const Fill As String = "FillPatternElement	id=170	name=Solid fill	cat=OST_FillPatterns	x.target:i=0"
    ''' <summary>
    ''' Text note type 150, the type of the notes placed by the tests.
    ''' </summary>
    Private Const TextType As String = "TextNoteType	id=150	name=2.5mm Arial	cat=OST_TextNotes"

    Private Shared Function Scheme(id As Integer, name As String, Optional entries As String = "") As String
        ' Builds a colour fill scheme line for the given id and name. The entries field is added
        ' only when entries are given, so Scheme(161, "Base") has none. Entries are split by "|",
        ' their fields by ";", with a colour's spaces written as "%20".
        Return "ColorFillScheme	id=" & id & "	name=" & name & "	x.category:e=-2000160	x.parameter:e=-1100048	x.title:s=Room Names" & If(entries = "", "", "	x.entries:s=" & entries)
    End Function

    <Fact>
    Public Sub ColourFillSchemesAreExportedToAWorkbookAndImportedIntoAnotherProject()
        Dim book = Path.Combine(dir, "schemes.xlsx")
        ' Scheme "By Name" with two entries, Office in red and Meeting in blue, both filled with
        ' pattern 170.
        Open(Fill, Scheme(160, "By Name", "storage=i3;value=sOffice;color=c255%200%200;fill=e170|storage=i3;value=sMeeting;color=c0%200%20255;fill=e170"))
        PluginSession.WhenShown("colourFillSchemesForm", Sub(f)
                                                            PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = book
                                                            ' Only row 0 is selected for export.
                                                            PluginSession.Ctl(Of DataGridView)(f, "dgv").ClearSelection()
                                                            PluginSession.Ctl(Of DataGridView)(f, "dgv").Rows(0).Selected = True
                                                            Press(f, "cmdExport")
                                                        End Sub)
        ' The form's second showing is cancelled, which ends the command.
        PluginSession.WhenShown("colourFillSchemesForm", Sub(f) Press(f, "cmdCancel"))
        Assert.Contains("Exported 1 Color Fill Schemes", PluginSession.Run("ZentaDex.colourFillSchemes"))
        ' Another project has only a scheme to start from.
        Dim doc = Open(Fill, Scheme(161, "Base"))
        PluginSession.WhenShown("colourFillSchemesForm", Sub(f)
                                                            PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = book
                                                            ' The import in the second project reads the
                                                            ' workbook written above.
                                                            Press(f, "cmdImport")
                                                        End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.colourFillSchemes"))
        ' The scheme is made from the one there and takes the exported entries.
        Dim made = Elements(Of ColorFillScheme)(doc).Single(Function(c) c.Name = "By Name")
        ' The title "Room Names" is kept on the scheme made.
        Assert.Equal("Room Names", made.Title)
        ' Each entry gives value, red, blue and fill: Office 255, 0 and Meeting 0, 255, both with
        ' fill 170.
        Assert.Equal({"Office 255 0 170", "Meeting 0 255 170"}, made.GetEntries().Select(Function(e) e.GetStringValue() & " " & e.Color.Red & " " & e.Color.Blue & " " & e.FillPatternId.IntegerValue))
    End Sub

    <Fact>
    Public Sub ParameterValueColoriserMakesAColouredFilterForEachValueOfTheViewFiltersParameter()
        ' Plan 20 applies filter 110, which catches rooms whose name equals Office.
        Dim doc = Open(Fill, TextType, "ViewPlan	id=20	name=Level 1	cat=OST_Views	type=17	level=2	x.viewtype:s=FloorPlan	p.VIEW_SCALE:i=100	x.filters:E=110",
                       "ParameterFilterElement	id=110	name=Offices	x.categories:E=-2000160	x.filter:s=and 1 param 0 1 str FilterStringEquals -1100048 0 Office")
        PluginSession.WhenShown("parValueColForm", Sub(f)
                                                      ' Both the legend and linked files are left out.
                                                      Check(f, "-cbCreateLeg", "-cbLinked")
                                                      Press(f, "cmdOK")
                                                  End Sub)
        ' The filter is picked by its name.
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickFromList(f, "Offices"))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.parameterValueColoriser"))
        ' The picked filter gives way to one filter a room name, each with a colour of its own.
        Dim plan = DirectCast(doc.GetElement(New ElementId(20)), Autodesk.Revit.DB.View)
        ' One filter per room name, named "Room Name = value - Rooms": Meeting, Office and Store,
        ' in that order.
        Assert.Equal({"Room Name = Meeting - Rooms", "Room Name = Office - Rooms", "Room Name = Store - Rooms"}, plan.GetFilters().Select(Function(i) doc.GetElement(i).Name))
        ' Each colour is packed into one integer, red × 65536 + green × 256 + blue, so (255, 0, 0)
        ' gives 16711680. Three distinct values mean three different colours.
        Assert.Equal(3, plan.GetFilters().Select(Function(i) plan.GetFilterOverrides(i).SurfaceForegroundPatternColor).Select(Function(c) c.Red * 65536 + c.Green * 256 + c.Blue).Distinct().Count())
    End Sub

    ' A project parameter (a parameter element, positive id) bound to walls, which have a type, is read from each wall.
    <Fact>
    Public Sub ParameterValueColoriserReadsAProjectParameterOfWalls()
        ' The Document line binds Fire Rating to walls as an instance parameter. The wall lines
        ' move their value to Fire Rating, giving Shell, Shell and Core.
        Dim doc = Open(Fill, TextType, "Document	title=sample	activeview=20	x.bind|:Fire Rating:s=instance	x.bindcats|:Fire Rating:E=-2100072",
                       "ParameterElement	id=31	name=Fire Rating", WallComments.Replace("p.ALL_MODEL_INSTANCE_COMMENTS", "p:Fire Rating"),
                       "ViewPlan	id=20	name=Level 1	cat=OST_Views	type=17	level=2	x.viewtype:s=FloorPlan	p.VIEW_SCALE:i=100	x.filters:E=110",
                       "ParameterFilterElement	id=110	name=Shell Walls	x.categories:E=-2100072	x.filter:s=and 1 param 0 1 str FilterStringEquals 31 0 Shell")
        PluginSession.WhenShown("parValueColForm", Sub(f)
                                                      ' Legend and linked files are off again.
                                                      Check(f, "-cbCreateLeg", "-cbLinked")
                                                      Press(f, "cmdOK")
                                                  End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickFromList(f, "Shell Walls"))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.parameterValueColoriser"))
        Dim plan = DirectCast(doc.GetElement(New ElementId(20)), Autodesk.Revit.DB.View)
        ' Two values, Core and Shell, give two filters. They are sorted, as their order is not
        ' fixed.
        Assert.Equal({"Fire Rating = Core - Walls", "Fire Rating = Shell - Walls"}, plan.GetFilters().Select(Function(i) doc.GetElement(i).Name).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub SiteDrapesThePickedLinesOntoThePickedTopography()
        ' A surface rising 1 foot in 10 eastwards; a line across it at height 0.
        Dim doc = Open("Category	id=300	name=Site Lines	parent=OST_Lines", "GraphicsStyle	id=301	name=Site Lines	x.cat:e=300	x.styletype:i=0",
                       "Architecture.TopographySurface	id=180	cat=OST_Topography	x.points:s=0 0 0;40 0 4;40 20 4;0 20 0	sel=1",
                       "ModelLine	id=181	cat=OST_Lines	loc=C Line 5 10 0 35 10 0	sel=1")
        PluginSession.WhenShown("siteForm", Sub(f)
                                               ' No offset from the surface.
                                               PluginSession.Ctl(Of TextBox)(f, "tbOffset").Text = "0"
                                               ' The spacing is typed as "3000".
                                               PluginSession.Ctl(Of TextBox)(f, "tbMinDist").Text = "3000"
                                               ' The line style is set by its name, matching
                                               ' graphics style 301.
                                               PluginSession.Ctl(Of ComboBox)(f, "comboLStyle").Text = "Site Lines"
                                               ' The original line is kept.
                                               Check(f, "-cbDelLine")
                                               Press(f, "cmdDropLine")
                                           End Sub)
        PluginSession.WhenShown("siteForm", Sub(f) Press(f, "cmdCancel"))
        ' The command must end with "Succeeded".
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.site"))
        ' Points every 3 metres along the line, each lifted onto the surface, joined in the style chosen.
        Dim draped = Elements(Of ModelLine)(doc).Where(Function(l) l.Id.IntegerValue <> 181).ToList()
        ' Trace: the surface rises 4 over 40 in x, so z = x / 10. The draped lines start at x 5,
        ' 15 and 25, at heights 0.5, 1.5 and 2.5.
        Assert.Equal({"(5, 10, 0.5)", "(15, 10, 1.5)", "(25, 10, 2.5)"}, draped.Select(Function(l) l.GeometryCurve.GetEndPoint(0).ToString()))
        ' The last one ends at x 35, height 3.5.
        Assert.Equal("(35, 10, 3.5)", draped.Last().GeometryCurve.GetEndPoint(1).ToString())
        ' Each draped line uses style 301.
        Assert.All(draped, Sub(l) Assert.Equal(301, l.LineStyle.Id.IntegerValue))
    End Sub

    ' Printing needs an installed printer, which this machine has none of: the command says so and stops, its
    ' transaction closed.
    <Fact>
    Public Sub ViewPrinterStopsWhereNoPrinterIsInstalled()
        Dim doc = Open()
        ' Run still returns the output, holding both the message and the cancel.
        Dim output = PluginSession.Run("ZentaDex.ViewPrinter")
        Assert.Contains("No installed printer", output)
        Assert.Contains("ZentaDex.ViewPrinter: Cancelled", output)
        ' Not modifiable means no transaction is left open.
        Assert.False(doc.IsModifiable)
    End Sub

    ' "Par View Name" works out the parameterised name of the sheet "Sheet1" and keeps it to itself.
    <Fact>
    Public Sub ParameterisedViewNameLeavesTheSheetAsItIs()
        ' Replaces sheet 21 with one named "Sheet1".
        Dim doc = Open("ViewSheet	id=21	name=Sheet1	cat=OST_Sheets	x.viewtype:s=DrawingSheet	p.SHEET_NUMBER@Sheet Number:s=A101")
        ' The whole output line, command name included, must read "Succeeded".
        Assert.Contains("ZentaDex.viewtest: Succeeded", PluginSession.Run("ZentaDex.viewtest"))
        ' The sheet's name is left as it was.
        Assert.Equal("Sheet1", doc.GetElement(New ElementId(21)).Name)
    End Sub

    ' No level at 0: levels at 4 and 14 feet move up by 4 and 14.
    <Fact>
    Public Sub Explode3dWorksWhenNoLevelIsAtZero()
        ' Replaces levels 2 and 3 with levels at elevations 4 and 14.
        Dim doc = Open(ThreeD, "Level	id=2	name=Level 1	cat=OST_Levels	x.elevation:d=4", "Level	id=3	name=Level 2	cat=OST_Levels	x.elevation:d=14")
        PluginSession.WhenShown("explode3DForm", Sub(f)
                                                    PluginSession.Ctl(Of RadioButton)(f, "rbFactor").Checked = True
                                                    ' A factor of 1.
                                                    PluginSession.Ctl(Of TextBox)(f, "tbFactor").Text = "1"
                                                    Press(f, "cmdOK")
                                                End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.explode3D"))
        ' Each displacement is read from its last "x=" field. Levels move by elevation × factor: 4
        ' × 1 and 14 × 1.
        Assert.Equal({"x=0 0 4", "x=0 0 14"}, Saved(doc, "DisplacementElement").Select(Function(l) l.Substring(l.LastIndexOf("x="))))
    End Sub

    ' The south face of the south wall (10 feet high) is clicked.
    <Fact>
    Public Sub SectionFromFaceLooksAtThePickedWallFace()
        ' The Document line supplies the face that was picked, and the Section constant adds
        ' section type 40 with section 41.
        Dim doc = Open("Document	title=sample	activeview=20	x.facepicks:s=7f3bdae4-cebb-4523-d777-2b0674a318d5-00000005:2:SURFACE", Section)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.makeSect"))
        ' A new section, opened, centred on the 40 by 10 foot face and cropped to 1.2 times it.
        Dim v = DirectCast(doc.ActiveView, ViewSection)
        ' The command opens the new section it makes.
        Assert.StartsWith("tmpSect-", v.Name)
        Assert.Equal(ViewType.Section, v.ViewType)
        ' The centre of a 40 by 10 face: x 20 and z 5. Y is where the face lies.
        Assert.True(v.Origin.IsAlmostEqualTo(New XYZ(20, -0.328083989501312, 5)))
        ' Trace: 1.2 × 40 = 48, half of it 24; 1.2 × 10 = 12, half of it 6.
        Assert.Equal({-24.0, -6, 24, 6}, {v.CropBox.Min.X, v.CropBox.Min.Y, v.CropBox.Max.X, v.CropBox.Max.Y})
    End Sub

    ' The south face of the south wall is clicked, then the pointer of an elevation that looks east from south of it.
    <Fact>
    Public Sub AlignElevationTurnsThePickedElevationToFaceThePickedWallFace()
        ' Elevation marker 190 at (20, -20) hosts elevation 192, which looks along -X. Viewer 191
        ' is selected (sel=1).
        Dim doc = Open("Document	title=sample	activeview=20	x.facepicks:s=7f3bdae4-cebb-4523-d777-2b0674a318d5-00000005:2:SURFACE",
                       "ViewFamilyType	id=195	name=Elevation	x.viewfamily:s=Elevation",
                       "ElevationMarker	id=190	cat=OST_Elev	type=195	loc=P 20 -20 0 0	x.view2:e=192",
                       "Element	id=191	name=East	cat=OST_Viewers	ownerview=20	sel=1",
                       "ViewSection	id=192	name=East	cat=OST_Views	type=195	host=190	level=2	x.viewtype:s=Elevation	x.origin:x=20 -20 0	x.right:x=0 -1 0	x.up:x=0 0 1	x.viewdir:x=-1 0 0	x.crop.min:x=-10 0 0	x.crop.max:x=10 10 30	p.VIEWER_CROP_REGION:i=1	p.VIEWER_BOTTOM_CLIP_OFFSET:d=30	p.VIEW_SCALE:i=50")
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.alignElev"))
        ' The marker turns a quarter, the elevation now looks north at the face, its cut plane just off it.
        Dim v = DirectCast(doc.GetElement(New ElementId(192)), ViewSection)
        ' The view's direction becomes (0, -1, 0).
        Assert.True(v.ViewDirection.IsAlmostEqualTo(New XYZ(0, -1, 0)))
        ' A range rather than one value, as the cut plane sits just off the face.
        Assert.InRange(v.Origin.Y, -0.33, -0.3)
        ' X is compared to six decimal places.
        Assert.Equal(20.0, v.Origin.X, 6)
    End Sub

    ' ---- the rules the jobs rest on ----

    <Fact>
    Public Sub SheetImportUpdatesTheSheetsOfTheFileByTheirUniqueIdsAndSkipsUnknownOnes()
        Dim doc = Open(Sheets)
        Dim list = Path.Combine(dir, "project-sheets.csv")
        ' The first row names sheet 97 by its real UniqueId. The second uses an id the model
        ' lacks.
        File.WriteAllText(list, "UniqueID,Sheet Name,Sheet Number" & vbCrLf & doc.GetElement(New ElementId(97)).UniqueId & ",Second Floor Plan (Revised),A102" & vbCrLf & "uid-999,Lost,Z1" & vbCrLf)
        Dim log = SheetImport(list)
        Assert.Equal("Second Floor Plan (Revised)", doc.GetElement(New ElementId(97)).Name)
        ' Sheet 21 is not in the file, so it keeps its name.
        Assert.Equal("Ground Floor Plan", doc.GetElement(New ElementId(21)).Name)
        ' The log shows the update, the field changed and the failure for the unknown id.
        Assert.Equal({"Updated Second Floor Plan (Revised)||", "-- Updated Sheet Name|Second Floor Plan (Revised)|", "FAILED - Sheet of UniqueID uid-999 not found.||"}, log)
    End Sub

    <Fact>
    Public Sub SheetImportWritesTheTitleBlockColumnsThatTheExportNames()
        ' Title block 98 on sheet 97 gets Drawn By "AB". The Replace changes only text found
        ' exactly as written, so the edit hangs on the Sheets constant's wording.
        Dim doc = Open(Sheets.Replace("ownerview=97" & vbTab & "loc=P 0 0 0 0", "ownerview=97" & vbTab & "loc=P 0 0 0 0" & vbTab & "p:Drawn By:s=AB"))
        Dim list = Path.Combine(dir, "project-sheets-tblock.csv")
        ' The column's "TBlock:" prefix points it at the title block's parameter.
        File.WriteAllText(list, "UniqueID,TBlock:Drawn By" & vbCrLf & doc.GetElement(New ElementId(97)).UniqueId & ",CD" & vbCrLf)
        SheetImport(list)
        ' The title block on sheet 97 now reads "CD".
        Assert.Equal("CD", doc.GetElement(New ElementId(98)).LookupParameter("Drawn By").AsString())
    End Sub

    <Fact>
    Public Sub SheetImportReadsTheValueThatAFormulaCellShows()
        Dim doc = Open(Sheets)
        Dim list = Path.Combine(dir, "project-sheets-formula.xlsx")
        ' Using disposes of the workbook once it is saved.
        Using wb As New ClosedXML.Excel.XLWorkbook()
            Dim ws = wb.AddWorksheet("Sheets")
            ws.Cell(1, 1).Value = "UniqueID"
            ws.Cell(1, 2).Value = "Sheet Number"
            ws.Cell(2, 1).Value = doc.GetElement(New ElementId(97)).UniqueId
            ' The cell holds the formula 100+2 and no typed value.
            ws.Cell(2, 2).FormulaA1 = "100+2"
            ' EvaluateFormulasBeforeSaving stores the formula's result, 102, in the file beside
            ' the formula.
            wb.SaveAs(list, New ClosedXML.Excel.SaveOptions With {.EvaluateFormulasBeforeSaving = True})
        End Using
        SheetImport(list)
        ' The sheet number becomes the text "102".
        Assert.Equal("102", DirectCast(doc.GetElement(New ElementId(97)), ViewSheet).SheetNumber)
    End Sub

    <Fact>
    Public Sub SheetCreationSkipsRowsWhoseTitleBlockIsNotInTheProject()
        Dim doc = Open(TitleBlock)
        Dim list = Path.Combine(dir, "sheets-missing.csv")
        ' The first row's family "A0 Sheet" is not in the model, so only the second row can make a
        ' sheet.
        File.WriteAllText(list, "Sheet Name,titleBlockFamily,titleBlockType,Sheet Number" & vbCrLf & "Sections,A0 Sheet,A0,A201" & vbCrLf & "Details,A1 Sheet,A1,A301" & vbCrLf)
        PluginSession.WhenShown("AddSheetsForm", Sub(f)
                                                    PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = list
                                                    Press(f, "cmdCreate")
                                                End Sub)
        Dim output = PluginSession.Run("ZentaDex.AddSheets")
        ' The output names the missing title block as "family:type".
        Assert.Contains("Title Block ""A0 Sheet:A0"" not found", output)
        Assert.Contains("Created 1 sheets", output)
        ' A101 from the sample plus A301. A201 is never made.
        Assert.Equal({"A101", "A301"}, Elements(Of ViewSheet)(doc).Select(Function(s) s.SheetNumber))
    End Sub

    <Fact>
    Public Sub PlaceElevationsStartsANewSheetForViewsThatNoLongerFit()
        ' Two sections of 2 by 1.2 feet on paper; the sheet holds one.
        Dim big = "	x.right:x=1 0 0	x.up:x=0 0 1	x.viewdir:x=0 -1 0	x.crop.min:x=-50 0 0	x.crop.max:x=50 60 30	p.VIEW_SCALE:i=50"
        ' Title block, section type 40 and element type 80, then sections 41 and 42. Each crop is
        ' 100 by 60 feet at 1:50.
        Dim doc = Open(TitleBlock, "ViewFamilyType	id=40	name=Building Section	x.viewfamily:s=Section", "ElementType	id=80	name=Title w Line	p.SYMBOL_LINETYPE_ELEM:e=-1",
                       "ViewSection	id=41	name=Section A	cat=OST_Views	type=40	x.viewtype:s=Section	x.origin:x=0 -5 0" & big,
                       "ViewSection	id=42	name=Section B	cat=OST_Views	type=40	x.viewtype:s=Section	x.origin:x=0 25 0" & big)
        PluginSession.WhenShown("placeElevsForm", Sub(f)
                                                     ' Both sections are picked.
                                                     PickRows(f, "dgrid", 41, 42)
                                                     PluginSession.Ctl(Of TextBox)(f, "tbShtNamePrefix").Text = "Sections "
                                                     PluginSession.Ctl(Of TextBox)(f, "tbStartNo").Text = "1"
                                                     PluginSession.Ctl(Of TextBox)(f, "tbSheetNameSuffix").Text = ""
                                                     PluginSession.Ctl(Of RadioButton)(f, "rbAutoInc").Checked = True
                                                     Press(f, "Button1")
                                                 End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.placeElevsNew"))
        ' Each new sheet's name maps to the id of its one placed view. Single fails if a sheet
        ' holds two views, and ToDictionary fails on two sheets of one name.
        Dim placed = Elements(Of ViewSheet)(doc).Where(Function(s) s.Id.IntegerValue <> 21).ToDictionary(Function(s) s.Name, Function(s) s.GetAllPlacedViews().Single().IntegerValue)
        ' The 2-foot width of each view leaves no room for both side by side on a 2.76-foot sheet,
        ' so each section lands on a sheet of its own.
        Assert.Equal(2, placed.Count)
        Assert.Equal({41, 42}, placed.Values.OrderBy(Function(i) i))
    End Sub

    <Fact>
    Public Sub ViewDuplicatorMakesTheAskedNumberOfDependentCopiesOfEachPickedView()
        Dim doc = Open(SecondPlan)
        ' cmdMulti opens the view duplicator.
        PluginSession.WhenShown("dupviewspecForm", Sub(f) Press(f, "cmdMulti"))
        ' Plan 50 is picked.
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PickFromList(f, "Level 1 - Furniture"))
        PluginSession.WhenShown("InputLineForm", Sub(f)
                                                    ' Two copies are asked for.
                                                    PluginSession.Ctl(Of TextBox)(f, "TextBox1").Text = "2"
                                                    Press(f, "cmdOK")
                                                End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.dupviewspec"))
        ' Plans with ids above 50 are the new copies. Each must have 50 as its primary.
        Assert.Equal({50, 50}, Elements(Of ViewPlan)(doc).Where(Function(v) v.Id.IntegerValue > 50).Select(Function(v) v.GetPrimaryViewId().IntegerValue))
        ' Plan 20 gets no dependents.
        Assert.Empty(DirectCast(doc.GetElement(New ElementId(20)), Autodesk.Revit.DB.View).GetDependentViewIds())
    End Sub

    <Fact>
    Public Sub DuplicateViewDetailsReplacesOnlyTheKindsTicked()
        ' Plans 20 and 50 each own a note and a line.
        Dim doc = Open(SecondPlan, "TextNote	id=51	cat=OST_TextNotes	ownerview=20	loc=P 5 5 0 0	x.text:s=North",
                       "DetailLine	id=52	cat=OST_Lines	ownerview=20	loc=C Line 0 0 0 5 0 0",
                       "TextNote	id=55	cat=OST_TextNotes	ownerview=50	loc=P 9 9 0 0	x.text:s=Old",
                       "DetailLine	id=56	cat=OST_Lines	ownerview=50	loc=C Line 0 9 0 5 9 0")
        PluginSession.WhenShown("dupviewspecForm", Sub(f)
                                                      PickRows(f, "dgv", 50)
                                                      ' Annotation is ticked with delete on. Detail lines
                                                      ' are unticked, and every other kind is off.
                                                      Check(f, "cbAnn", "-cbDet", "cbDel", "-cbOver", "-cbOpen", "-cbCheckDiff", "-cbDims", "-cbTags", "-cbFills", "-cbGroups", "-cbPlan")
                                                      Press(f, "cmdOK")
                                                  End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.dupviewspec"))
        ' The old note goes and the active view's comes; the lines, not ticked, stay as they were.
        Dim target = Owned(doc, 50)
        ' The old note "Old" is gone, and "North" is copied in.
        Assert.Equal({"North"}, target.OfType(Of TextNote).Select(Function(t) t.Text))
        Assert.Equal({56}, target.OfType(Of DetailLine).Select(Function(l) l.Id.IntegerValue))
    End Sub

    <Fact>
    Public Sub Isolate3dCanSelectEverythingButThePickedRooms()
        Dim doc = Open(ThreeDType)
        ' A 5 percent border, reversed: everything but what is picked.
        Iso3dSettings("5", "rbReverse")
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.Isolate3d"))
        ' Levels, walls, doors and room 201 shown in the new view; not rooms 101 and 102.
        Assert.Equal({2, 3, 5, 6, 7, 8, 9, 12, 13, 16}, New UIDocument(doc).Selection.GetElementIds().Select(Function(i) i.IntegerValue).OrderBy(Function(i) i))
    End Sub

    <Fact>
    Public Sub ViewTo3dBoxesTheActiveSectionsCropAndDepth()
        ' Section 41 is made active. Its crop runs from -30 to 0 in depth.
        Dim doc = Open(ThreeDType, "Document	title=sample	activeview=41", "ViewFamilyType	id=40	name=Building Section	x.viewfamily:s=Section",
                       "ViewSection	id=41	name=Section A	cat=OST_Views	type=40	x.viewtype:s=Section	x.origin:x=10 -5 0	x.right:x=1 0 0	x.up:x=0 0 1	x.viewdir:x=0 -1 0	x.crop.min:x=-12 -1 -30	x.crop.max:x=12 12 0	p.VIEW_SCALE:i=50")
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.viewTo3d"))
        ' Trace: the box's transform places x at 10 + (-12 to 12), which is -2 to 22, and z from
        ' up, -1 to 12. Depth -30 to 0 along the view direction (0, -1, 0) from y -5 gives y -5 to
        ' 25.
        Dim b = DirectCast(doc.ActiveView, View3D).GetSectionBox()
        ' Across and up the crop, and from the cut plane back 30 feet to the far clip, at the section's place.
        Assert.Equal("(-2, -5, -1) (22, 25, 12)", b.Transform.OfPoint(b.Min).ToString() & " " & b.Transform.OfPoint(b.Max).ToString())
    End Sub

    <Fact>
    Public Sub GetOverriddenElementsRevealsAndSelectsTheHiddenOnesWhenAsked()
        ' Element 5 has an override, and element 6 is hidden in the view.
        Dim doc = Open("ViewPlan	id=20	name=Level 1	cat=OST_Views	type=17	level=2	x.viewtype:s=FloorPlan	p.VIEW_SCALE:i=100	x.ovr.e.5:s=projlineweight=i5	x.hidden:E=6")
        Dim output = PluginSession.Run("ZentaDex.getOverriddenElements")
        ' The output reports that one element was hidden.
        Assert.Contains("NOTE: 1 were hidden", output)
        ' The hidden element 6 is selected.
        Assert.Equal({6}, New UIDocument(doc).Selection.GetElementIds().Select(Function(i) i.IntegerValue))
        ' The view is in reveal-hidden mode.
        Assert.True(doc.ActiveView.IsInTemporaryViewMode(TemporaryViewMode.RevealHiddenElements))
    End Sub

    <Fact>
    Public Sub AnIsolatingVisibilitySetIsolatesItsCategoriesAndItsButtonEndsTheIsolation()
        Dim doc = Open()
        ' Set 5, "Doors only", isolating the Doors category, saved with cmdOK.
        PluginSession.WhenShown("visibilityForm", Sub(f) FillVisibilitySet(f, 5, "Doors only", True, "Doors", "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.Visibility"))
        ' The first run of the set's command isolates the doors.
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.v5"))
        Assert.Equal({0, 2}, {ShownIn(doc, 20, BuiltInCategory.OST_Walls), ShownIn(doc, 20, BuiltInCategory.OST_Doors)})
        ' The second run ends the isolation.
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.v5"))
        Assert.Equal({5, 2}, {ShownIn(doc, 20, BuiltInCategory.OST_Walls), ShownIn(doc, 20, BuiltInCategory.OST_Doors)})
    End Sub

    <Fact>
    Public Sub GoToSheetFindsTheSheetOfTheActiveScheduleByItsPlacement()
        ' View 22 is made active. Schedule instance 200 of it sits on sheet 97 at (0.5, 1.5).
        Dim doc = Open("Document	title=sample	activeview=22", "ViewSheet	id=97	name=Schedules	cat=OST_Sheets	x.viewtype:s=DrawingSheet	p.SHEET_NUMBER@Sheet Number:s=A901",
                       "ScheduleSheetInstance	id=200	name=Room Schedule	host=22	ownerview=97	loc=P 0.5 1.5 0 0")
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.goToSheet"))
        ' Sheet 97, the one holding the schedule, becomes active.
        Assert.Equal(97, doc.ActiveView.Id.IntegerValue)
        ' The schedule's instance on that sheet is selected.
        Assert.Equal({200}, New UIDocument(doc).Selection.GetElementIds().Select(Function(i) i.IntegerValue))
    End Sub

    <Fact>
    Public Sub SheetManagerMovesTheChosenSheetsContentsToAlignTheirTitleBlocksWithTheActiveOne()
        ' Sheet 97's title block 98 sits at (0.5, 0.2) and its viewport 99 at (1.5, 1.2). Sheet
        ' 133 has an A3 title block.
        Dim doc = Open(Sheets, SecondPlan, "FamilyInstance	id=98	name=A1	cat=OST_TitleBlocks	type=31	ownerview=97	loc=P 0.5 0.2 0 0",
                       "Viewport	id=99	name=	cat=OST_Viewports	host=50	ownerview=97	loc=P 1.5 1.2 0 0",
                       "FamilySymbol	id=33	name=A3	cat=OST_TitleBlocks	host=30	p.SHEET_WIDTH:d=1.38	p.SHEET_HEIGHT:d=0.97",
                       "ViewSheet	id=133	name=Site Plan	cat=OST_Sheets	x.viewtype:s=DrawingSheet	p.SHEET_NUMBER@Sheet Number:s=A103",
                       "FamilyInstance	id=134	name=A3	cat=OST_TitleBlocks	type=33	ownerview=133	loc=P 0 0 0 0")
        Dim listed As List(Of String) = Nothing
        PluginSession.WhenShown("copyLegendForm", Sub(f)
                                                     Dim g = PluginSession.Ctl(Of DataGridView)(f, "dgSheets")
                                                     ' Each other sheet is listed with its own title block.
                                                     listed = g.Rows.Cast(Of DataGridViewRow).Where(Function(r) CStr(r.Cells(1).Value) <> "").Select(Function(r) CStr(r.Cells(1).Value) & " " & CStr(r.Cells(4).Value)).OrderBy(Function(x) x).ToList()
                                                     ' The selection is cleared first, so only A102 is
                                                     ' chosen.
                                                     g.ClearSelection()
                                                     g.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells(1).Value) = "A102").Selected = True
                                                     ' cbZero is unticked.
                                                     Check(f, "-cbZero")
                                                     Press(f, "cmdAlignTblocks")
                                                 End Sub)
        Dim log As List(Of String) = Nothing
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                       log = Rows(f, "DataGridView")
                                                       Press(f, "cmdOK")
                                                   End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.copyLegend"))
        ' Cell 4 shows each sheet's title block as "family : type".
        Assert.Equal({"A102 A1 Sheet : A1", "A103 A1 Sheet : A3"}, listed)
        ' The log reports sheet A102 moved.
        Assert.Equal({"A102|Second Floor Plan|Moved"}, log)
        ' The title block moves from (0.5, 0.2) to the origin, where the active sheet's title
        ' block is.
        Assert.True(DirectCast(doc.GetElement(New ElementId(98)).Location, LocationPoint).Point.IsAlmostEqualTo(XYZ.Zero))
        ' The viewport moves by the same amount: 1.5 − 0.5 = 1 and 1.2 − 0.2 = 1.
        Assert.True(DirectCast(doc.GetElement(New ElementId(99)), Viewport).GetBoxCenter().IsAlmostEqualTo(New XYZ(1, 1, 0)))
    End Sub

    <Fact>
    Public Sub ForeBackInTheActiveViewOnlyBringsItsImportsForwardAndLeavesOtherViews()
        ' Both imports are in the background (1): 140 in plan 20 and 143 in plan 50.
        Dim doc = Open(SecondPlan, "ElementType	id=141	name=survey.dwg", "ImportInstance	id=140	name=survey.dwg	type=141	ownerview=20	p.IMPORT_BACKGROUND:i=1",
                       "ImportInstance	id=143	name=survey.dwg	type=141	ownerview=50	p.IMPORT_BACKGROUND:i=1")
        PluginSession.WhenShown("foreBackForm", Sub(f)
                                                   ' rbThisView limits the change to the active view.
                                                   PluginSession.Ctl(Of RadioButton)(f, "rbThisView").Checked = True
                                                   ' cmdFore brings the imports forward.
                                                   Press(f, "cmdFore")
                                               End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.foreback"))
        ' 140 comes forward to 0. 143, in another view, stays at 1.
        Assert.Equal({0, 1}, {140, 143}.Select(Function(i) doc.GetElement(New ElementId(i)).Parameter(BuiltInParameter.IMPORT_BACKGROUND).AsInteger()))
    End Sub

    <Fact>
    Public Sub ColourFillSchemeImportUpdatesTheSchemeOfTheSameName()
        Dim book = Path.Combine(dir, "scheme-update.xlsx")
        ' One entry, Office in red.
        Dim entries = "storage=i3;value=sOffice;color=c255%200%200;fill=e170"
        Open(Fill, Scheme(160, "By Name", entries))
        PluginSession.WhenShown("colourFillSchemesForm", Sub(f)
                                                            PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = book
                                                            Dim g = PluginSession.Ctl(Of DataGridView)(f, "dgv")
                                                            ' Here the row is chosen by making its first cell
                                                            ' current, not by selecting it.
                                                            g.CurrentCell = g.Rows(0).Cells(0)
                                                            Press(f, "cmdExport")
                                                        End Sub)
        PluginSession.WhenShown("colourFillSchemesForm", Sub(f) Press(f, "cmdCancel"))
        ' The output reports one scheme exported.
        Assert.Contains("Exported 1 Color Fill Schemes", PluginSession.Run("ZentaDex.colourFillSchemes"))
        ' The other project colours offices green: the import gives them red again, in the same scheme.
        Dim doc = Open(Fill, Scheme(160, "By Name", entries.Replace("c255%200%200", "c0%20255%200")))
        PluginSession.WhenShown("colourFillSchemesForm", Sub(f)
                                                            PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = book
                                                            Press(f, "cmdImport")
                                                        End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.colourFillSchemes"))
        ' A single scheme remains, so the import updated it and did not add one.
        Dim kept = Elements(Of ColorFillScheme)(doc).Single()
        ' The scheme keeps its id, 160.
        Assert.Equal(160, kept.Id.IntegerValue)
        ' Office is red again: red 255, green 0.
        Assert.Equal({"Office 255 0"}, kept.GetEntries().Select(Function(e) e.GetStringValue() & " " & e.Color.Red & " " & e.Color.Green))
    End Sub
End Class
