Imports ClosedXML.Excel

''' <summary>
''' Command group 5 (import/export, files, health, cleanup), run as their ribbon buttons run them.
''' </summary>
Public Class FilesTests

    Private Shared Function tempDir() As String
        Dim d = Path.Combine(Path.GetTempPath().TrimEnd("/"c, "\"c), "zentadex-files-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ' A path as Windows writes it, which the plug-in splits at its "\" (Mono maps it back, MONO_IOMAP).
    Private Shared Function winPath(p As String) As String
        Return p.Replace("/", "\")
    End Function

    ' The cells of a workbook's first sheet, row by row.
    Private Shared Function sheetRows(file As String) As List(Of String())
        Using wb As New XLWorkbook(file)
            Return wb.Worksheet(1).RangeUsed().Rows().Select(Function(r) r.Cells().Select(Function(c) c.GetString()).ToArray()).ToList()
        End Using
    End Function

    Private Shared Sub press(f As Form, button As String)
        Dim b = PluginSession.Ctl(Of Button)(f, button)
        f.ActiveControl = b
        b.PerformClick()
    End Sub

    ' A file dialog answered as a user types a path and presses its Open/Save button.
    Private Shared Sub fileDialog(f As Form, file As String)
        Descendants(f).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("*")).Text = file
        DirectCast(f.AcceptButton, Button).PerformClick()
    End Sub

    ' The cells of a form's grid, row by row, as the user reads them.
    Private Shared Function gridRows(f As Form) As List(Of String())
        Dim g = Descendants(f).OfType(Of DataGridView)().First()
        Return g.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) If(c.Value, "").ToString()).ToArray()).ToList()
    End Function

    Private Shared Function Descendants(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function

    Private Shared Function sampleModel() As String
        Return File.ReadAllText(Path.Combine(Path.GetDirectoryName(GetType(FilesTests).Assembly.Location), "sample.model"))
    End Function

    ' The door family "Door A.rfa" in the folder (its plan view Ref. Level), with more lines ("|" for a tab, "\n" for a line end).
    Private Shared Sub doorAFamily(fams As String, Optional more As String = "")
        File.WriteAllText(Path.Combine(fams, "Door A.rfa"), ("Document|title=Door A|family=1\nFamily|id=1|name=|x.ownerfamily:b=1|x.familycategory:e=-2000023\n" &
                          "ViewPlan|id=2|name=Ref. Level|x.viewtype:s=FloorPlan\n" & more).Replace("|", vbTab).Replace("\n", vbLf))
    End Sub

    Private Shared Function room(doc As Document, number As String) As Element
        Return New FilteredElementCollector(doc).OfCategory(BuiltInCategory.OST_Rooms).First(Function(r) r.LookupParameter("Number").AsString() = number)
    End Function

    <Fact>
    Public Sub AnythingExportsRoomsToExcelAndImportsTheEditedSheet()
        Dim doc = PluginSession.Open()
        Dim xlsx = Path.Combine(tempDir(), "rooms.xlsx")
        Dim fill = Sub(f As Form, button As String)
                       PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = xlsx
                       Dim cats = PluginSession.Ctl(Of CheckedListBox)(f, "comboCat")
                       For i = 0 To cats.Items.Count - 1
                           cats.SetItemChecked(i, cats.Items(i).ToString() = "Rooms")
                       Next
                       PluginSession.Ctl(Of RadioButton)(f, "rbIns").Checked = True
                       For Each c In {"cbNames", "cbHeaders", "cbPickPar", "cbPickElements", "cbSaveExport", "cbType", "cbHost", "cbHostType", "cbRoom", "cbNull"}
                           PluginSession.Ctl(Of CheckBox)(f, c).Checked = False
                       Next
                       PluginSession.Ctl(Of CheckBox)(f, "cbWriteOnly").Checked = True
                       PluginSession.Ctl(Of CheckBox)(f, "cbOverWrite").Checked = True
                       press(f, button)
                   End Sub
        PluginSession.WhenShown("ImportExportAnythingForm", Sub(f) fill(f, "cmdExport"))
        PluginSession.WhenShown("ImportExportAnythingForm", Sub(f) press(f, "cmdCancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.ImportExportAnything"))
        Dim rows = sheetRows(xlsx)
        Assert.Equal({"UniqueID", "Name", "Limit Offset", "Number"}, rows(0).Take(4))
        Assert.Equal({doc.GetElement(New ElementId(14)).UniqueId, "Office", "3048", "101"}, rows(1).Take(4))
        Assert.Equal(4, rows.Count)
        ' The sheet edited as a user would, then read back in.
        Using wb As New XLWorkbook(xlsx)
            wb.Worksheet(1).Cell(2, 2).Value = "Lab"
            wb.Save()
        End Using
        PluginSession.WhenShown("ImportExportAnythingForm", Sub(f) fill(f, "cmdImport"))
        PluginSession.WhenShown("dataViewGridForm", Sub(f) press(f, "cmdOK"))
        PluginSession.WhenShown("ImportExportAnythingForm", Sub(f) press(f, "cmdCancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.ImportExportAnything"))
        Assert.Equal("Lab", room(doc, "101").LookupParameter("Name").AsString())
        Assert.Equal("Meeting", room(doc, "102").LookupParameter("Name").AsString())
    End Sub

    ' Create Template writes the plug-in's FormattedTemplate.xlsx filled for the ticked category; Export to Excel adds
    ' a sheet with the doors grouped by type, each group headed and totalled. Each step ends where the plug-in opens
    ' the workbook in Excel (no desktop here), so each is one run.
    <Fact>
    Public Sub FormattedCreatesATemplateThenExportsGroupedAndTotalled()
        Dim doc = PluginSession.Open()
        Dim xlsx = Path.Combine(tempDir(), "doors-template.xlsx")
        Dim fill = Sub(f As Form, button As String)
                       PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = xlsx
                       Dim cats = PluginSession.Ctl(Of CheckedListBox)(f, "comboCat")
                       For i = 0 To cats.Items.Count - 1
                           cats.SetItemChecked(i, cats.Items(i).ToString() = "Doors")
                       Next
                       cats.SelectedItem = "Doors"
                       PluginSession.Ctl(Of RadioButton)(f, "rbIns").Checked = True
                       For Each c In {"cbPick", "cbPickPar", "cbType", "cbHost", "cbHostType", "cbRoom", "cbNull"}
                           PluginSession.Ctl(Of CheckBox)(f, c).Checked = False
                       Next
                       PluginSession.Ctl(Of CheckBox)(f, "cbWriteOnly").Checked = True
                       press(f, button)
                   End Sub
        PluginSession.WhenShown("ImportExportFormattedForm", Sub(f) fill(f, "cmdCreateTemplate"))
        PluginSession.WhenShown("DialogForm", Sub(f) fileDialog(f, xlsx))
        Assert.Contains("openFileInDefApp", PluginSession.Run("ZentaDex.ImportExportFormatted"))
        Dim template = sheetRows(xlsx)
        Assert.Equal({"impexpCategory", "Doors", "byInstance"}, template(0).Take(3))
        Assert.Equal({"UniqueID", "Name", "Family"}, template(1).Take(3))
        Assert.Equal({"sortgroup", "Name\g", "Family"}, template(5).Take(3))

        PluginSession.WhenShown("ImportExportFormattedForm", Sub(f) fill(f, "cmdExportToExcel"))
        Assert.Contains("openFileInDefApp", PluginSession.Run("ZentaDex.ImportExportFormatted"))
        Using wb As New XLWorkbook(xlsx)
            Dim made = wb.Worksheets.Single(Function(w) w.Name.StartsWith("Formatted(")).RangeUsed().Rows().Select(Function(r) r.Cells().Select(Function(c) c.GetString()).ToArray()).ToList()
            Dim data = made.SkipWhile(Function(r) r(0) <> "grandtotal").Skip(1).Where(Function(r) r(0) <> "").ToList()
            Assert.Equal({"AutoGengroupheader1", doc.GetElement(New ElementId(12)).UniqueId, doc.GetElement(New ElementId(13)).UniqueId, "AutoGengrouptotal1", "AutoGengrandtotal"}, data.Select(Function(r) r(0)))
            Assert.Equal("Doors of 0915 x 2134mm", data(0)(1))
            Assert.Equal("101-1", data(1)(4))
            Assert.Equal({"Total for 0915 x 2134mm - Count 2", "2"}, {data(3)(1), data(3)(6)})
            ' The template without its Count column: each door counts one.
            wb.Worksheets.Single(Function(w) w.Name.StartsWith("Formatted(")).Delete()
            wb.Worksheet("Formatted").Column(7).Delete()
            wb.Save()
        End Using
        PluginSession.WhenShown("ImportExportFormattedForm", Sub(f) fill(f, "cmdExportToExcel"))
        Assert.Contains("openFileInDefApp", PluginSession.Run("ZentaDex.ImportExportFormatted"))
        Assert.Contains("Total for 0915 x 2134mm - Count 2", sheetRows(xlsx).Select(Function(r) r(1)))
    End Sub
    ' The project's settings objects, each with its properties and values, written to the plug-in's log (revit.log in its
    ' temp folder), which the command starts afresh.
    <Fact>
    Public Sub ImportExportSettingsLogsTheProjectSettings()
        PluginSession.Open()
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.importExportSettings"))
        Dim log = File.ReadAllLines(Path.Combine(Path.GetTempPath(), "revit.log"))
        Assert.Equal({"AreaVolumeSettings", "EnergyDataSettings", "DuctSettings", "DuctSizeSettings", "ElectricalSetting", "PipeSettings", "StructuralSettings"},
                     log.Where(Function(l) l.EndsWith("Settings") OrElse l.EndsWith("Setting")))
        Assert.Contains("-- ComputeVolumes,False", log)
    End Sub
    ' The sheet is drawn in the active drafting view: each cell's text as a text note in its place (columns left to
    ' right, rows downwards), the grid as detail lines, bordered edges in a line style named after the border.
    <Fact>
    Public Sub DrawExcelDrawsTheSheetInTheDraftingView()
        Dim model = sampleModel().Replace("activeview=20", "activeview=30") &
            "ViewFamilyType" & vbTab & "id=29" & vbTab & "name=Drafting View" & vbTab & "x.viewfamily:s=Drafting" & vbLf &
            "ViewDrafting" & vbTab & "id=30" & vbTab & "name=Schedule Sheet" & vbTab & "cat=OST_Views" & vbTab & "type=29" & vbTab & "x.viewtype:s=DraftingView" & vbTab & "p.VIEW_SCALE:i=1" & vbLf &
            "TextNoteType" & vbTab & "id=31" & vbTab & "name=2.5mm Arial" & vbTab & "p.TEXT_FONT:s=Arial" & vbTab & "p.TEXT_SIZE:d=0.0082" & vbTab & "p.TEXT_STYLE_BOLD:i=0" & vbTab & "p.TEXT_STYLE_ITALIC:i=0" & vbTab & "p.TEXT_STYLE_UNDERLINE:i=0" & vbTab & "p.LINE_COLOR@Color:i=0" & vbLf &
            "FillPatternElement" & vbTab & "id=32" & vbTab & "name=<Solid fill>" & vbTab & "cat=OST_FillPatterns" & vbLf &
            "FilledRegionType" & vbTab & "id=33" & vbTab & "name=Solid Black" & vbTab & "x.fgpattern:e=32" & vbLf
        Dim doc = PluginSession.Open(model)
        Dim xlsx = Path.Combine(tempDir(), "sheet.xlsx")
        Using wb As New XLWorkbook()
            wb.Style.Font.FontColor = XLColor.FromTheme(XLThemeColor.Text1)
            Dim ws = wb.AddWorksheet("Doors")
            ws.Cell(1, 1).Value = "Door"
            ws.Cell(1, 2).Value = "Width"
            ws.Cell(2, 1).Value = "D1"
            ws.Cell(2, 2).Value = 900
            ws.Range("A1:B2").Style.Border.OutsideBorder = XLBorderStyleValues.Thin
            ws.Cell(1, 1).Style.Fill.SetPatternType(XLFillPatternValues.LightGray).Fill.SetPatternColor(XLColor.Black).Fill.SetBackgroundColor(XLColor.Yellow)
            ' A heading in the theme's first accent colour on a fill of the same colour lightened.
            ws.Cell(1, 2).Style.Fill.SetBackgroundColor(XLColor.FromTheme(XLThemeColor.Accent1, 0.8)).Font.SetFontColor(XLColor.FromTheme(XLThemeColor.Accent1))
            wb.SaveAs(xlsx)
        End Using
        Dim draw = Function(d As Document)
                       PluginSession.WhenShown("drawExcelForm", Sub(f)
                                                                     PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = xlsx
                                                                     For Each c In {"cbHeaders", "cbPickPt", "cbAutosplit", "cbCreateSheets"}
                                                                         PluginSession.Ctl(Of CheckBox)(f, c).Checked = False
                                                                     Next
                                                                     press(f, "cmdAddUpd")
                                                                 End Sub)
                       Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.drawExcel"))
                       ' The hatched cell's yellow background is solid: the model's own solid pattern; the hatch shows over it.
                       Dim hatched = New FilteredElementCollector(d).OfClass(GetType(FilledRegionType)).Cast(Of FilledRegionType)().Single(Function(t) t.BackgroundPatternColor IsNot Nothing AndAlso t.BackgroundPatternColor.Green - t.BackgroundPatternColor.Blue = 255)
                       Assert.Equal(1, hatched.get_Parameter(BuiltInParameter.FILLED_REGION_FOREGROUND_PATTERN_VISIBLE).AsInteger())
                       Return hatched.BackgroundPatternId.IntegerValue
                   End Function
        Assert.Equal(32, draw(doc))
        ' Again in another model, whose solid pattern has another id.
        Assert.Equal(34, draw(PluginSession.Open(model.Replace("id=32", "id=34").Replace("e=32", "e=34"))))
        Dim notes = New FilteredElementCollector(doc, New ElementId(30)).OfClass(GetType(TextNote)).Cast(Of TextNote)().ToDictionary(Function(t) t.Text, Function(t) t.Coord)
        Assert.Equal({"900", "D1", "Door", "Width"}, notes.Keys.OrderBy(Function(k) k))
        Assert.True(notes("Door").X < notes("Width").X AndAlso notes("Door").Y > notes("D1").Y)
        ' The workbook's font takes theme colour 1 (Text 1, the theme's first dark colour), as Excel's default: black text;
        ' the heading keeps the accent colour (4F81BD) untinted.
        Assert.All(New FilteredElementCollector(doc, New ElementId(30)).OfClass(GetType(TextNote)).Cast(Of TextNote)(), Sub(t) Assert.Equal(If(t.Text = "Width", &H4F + &H81 * 256 + &HBD * 65536, 0), doc.GetElement(t.GetTypeId()).get_Parameter(BuiltInParameter.LINE_COLOR).AsInteger()))
        Dim lines = New FilteredElementCollector(doc, New ElementId(30)).OfClass(GetType(CurveElement)).Cast(Of CurveElement)().ToList()
        Assert.NotEmpty(lines)
        Assert.Contains(lines, Function(l) l.LineStyle.Name = "XL-Thin-0-0-0")
    End Sub
    ' Split into pages drawn in views of their own that already hold elements: the first page's deletion is confirmed,
    ' and the later pages' views are cleared without asking again.
    <Fact>
    Public Sub DrawExcelAsksOnceToClearThePagesViews()
        Dim doc = PluginSession.Open(sampleModel().Replace("activeview=20", "activeview=30") &
            "ViewFamilyType" & vbTab & "id=29" & vbTab & "name=Drafting View" & vbTab & "x.viewfamily:s=Drafting" & vbLf &
            "ViewDrafting" & vbTab & "id=30" & vbTab & "name=XL-sheet-Doors-(1)" & vbTab & "cat=OST_Views" & vbTab & "type=29" & vbTab & "x.viewtype:s=DraftingView" & vbTab & "p.VIEW_SCALE:i=1" & vbLf &
            "ViewDrafting" & vbTab & "id=31" & vbTab & "name=XL-sheet-Doors-(2)" & vbTab & "cat=OST_Views" & vbTab & "type=29" & vbTab & "x.viewtype:s=DraftingView" & vbTab & "p.VIEW_SCALE:i=1" & vbLf &
            "TextNote" & vbTab & "id=32" & vbTab & "ownerview=30" & vbLf & "TextNote" & vbTab & "id=33" & vbTab & "ownerview=31" & vbLf &
            "TextNoteType" & vbTab & "id=35" & vbTab & "name=2.5mm Arial" & vbTab & "p.TEXT_FONT:s=Arial" & vbTab & "p.TEXT_SIZE:d=0.0082" & vbLf &
            "FillPatternElement" & vbTab & "id=36" & vbTab & "name=<Solid fill>" & vbTab & "cat=OST_FillPatterns" & vbLf &
            "FilledRegionType" & vbTab & "id=37" & vbTab & "name=Solid Black" & vbTab & "x.fgpattern:e=36" & vbLf)
        Dim xlsx = Path.Combine(tempDir(), "sheet.xlsx")
        Using wb As New XLWorkbook()
            Dim ws = wb.AddWorksheet("Doors")
            ws.Cell(1, 1).Value = "D1"
            ws.Cell(2, 1).Value = "D2"
            wb.SaveAs(xlsx)
        End Using
        PluginSession.WhenShown("drawExcelForm", Sub(f)
                                                      PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = xlsx
                                                      For Each c In {"cbHeaders", "cbPickPt", "cbAutosplit", "cbCreateSheets"}
                                                          PluginSession.Ctl(Of CheckBox)(f, c).Checked = c.Length > 9
                                                      Next
                                                      PluginSession.Ctl(Of TextBox)(f, "tbSplitRows").Text = "1"
                                                      press(f, "cmdAddUpd")
                                                  End Sub)
        Dim shown = PluginSession.Run("ZentaDex.drawExcel")
        Assert.Contains("Succeeded", shown)
        Assert.Equal(1, shown.Split({"Delete existing elements"}, StringSplitOptions.None).Length - 1)
        Assert.Empty(New FilteredElementCollector(doc).OfClass(GetType(TextNote)).Where(Function(t) t.Id.IntegerValue < 34))
    End Sub
    ' Split into pages of two rows, each headed by the two header rows (a title, then bordered headings): the second
    ' page's rows are drawn below its headings.
    <Fact>
    Public Sub DrawExcelDrawsThePageRowsBelowTheHeaderRows()
        Dim doc = PluginSession.Open(sampleModel().Replace("activeview=20", "activeview=30") &
            "ViewFamilyType" & vbTab & "id=29" & vbTab & "name=Drafting View" & vbTab & "x.viewfamily:s=Drafting" & vbLf &
            "ViewDrafting" & vbTab & "id=30" & vbTab & "name=Schedule Sheet" & vbTab & "cat=OST_Views" & vbTab & "type=29" & vbTab & "x.viewtype:s=DraftingView" & vbTab & "p.VIEW_SCALE:i=1" & vbLf &
            "TextNoteType" & vbTab & "id=31" & vbTab & "name=2.5mm Arial" & vbTab & "p.TEXT_FONT:s=Arial" & vbTab & "p.TEXT_SIZE:d=0.0082" & vbLf &
            "FillPatternElement" & vbTab & "id=32" & vbTab & "name=<Solid fill>" & vbTab & "cat=OST_FillPatterns" & vbLf &
            "FilledRegionType" & vbTab & "id=33" & vbTab & "name=Solid Black" & vbTab & "x.fgpattern:e=32" & vbLf)
        Dim xlsx = Path.Combine(tempDir(), "sheet.xlsx")
        Using wb As New XLWorkbook()
            Dim ws = wb.AddWorksheet("Doors")
            ws.Cell(1, 1).Value = "Doors"
            ws.Cell(2, 1).Value = "Door"
            ws.Cell(2, 2).Value = "Width"
            ws.Range("A2:B2").Style.Border.OutsideBorder = XLBorderStyleValues.Thin
            ws.Cell(3, 1).Value = "D1"
            ws.Cell(4, 1).Value = "D2"
            wb.SaveAs(xlsx)
        End Using
        PluginSession.WhenShown("drawExcelForm", Sub(f)
                                                      PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = xlsx
                                                      For Each c In {"cbHeaders", "cbPickPt", "cbAutosplit", "cbCreateSheets"}
                                                          PluginSession.Ctl(Of CheckBox)(f, c).Checked = c = "cbHeaders" OrElse c = "cbAutosplit"
                                                      Next
                                                      PluginSession.Ctl(Of TextBox)(f, "tbHeaderRows").Text = "2"
                                                      PluginSession.Ctl(Of TextBox)(f, "tbSplitRows").Text = "2"
                                                      press(f, "cmdAddUpd")
                                                  End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.drawExcel"))
        Dim notes = New FilteredElementCollector(doc, New ElementId(30)).OfClass(GetType(TextNote)).Cast(Of TextNote)().ToList()
        Assert.All(notes.Where(Function(t) t.Text = "Door"), Sub(t) Assert.True(t.Coord.Y > notes.Single(Function(n) n.Text = "D1").Coord.Y))
    End Sub
    ' The chosen schedules as sheets of one workbook (title row, headings, rows), with the creation log; the run ends
    ' where the plug-in shows the workbook in Explorer (no desktop shell here).
    <Fact>
    Public Sub ScheduleExportWritesEachChosenScheduleAsASheet()
        PluginSession.Open()
        Dim xlsx = Path.Combine(tempDir(), "P01.xlsx")
        Dim logged As String() = Nothing
        PluginSession.WhenShown("scheduleExportForm", Sub(f)
                                                           PluginSession.Ctl(Of TextBox)(f, "tbProject").Text = "P01"
                                                           For Each c In {"cbMultiSheet", "cbXlsx", "cbTitle", "cbCSV", "cbTxt"}
                                                               PluginSession.Ctl(Of CheckBox)(f, c).Checked = c.Length > 5
                                                           Next
                                                           PluginSession.Ctl(Of DataGridView)(f, "dgv").Rows(0).Selected = True
                                                           press(f, "cmdExport")
                                                       End Sub)
        PluginSession.WhenShown("DialogForm", Sub(f) fileDialog(f, xlsx))
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                         logged = gridRows(f).Select(Function(r) String.Join("|", r)).ToArray()
                                                         press(f, "cmdOK")
                                                     End Sub)
        Assert.Contains("Shell", PluginSession.Run("ZentaDex.scheduleExport"))
        Assert.Contains(logged, Function(l) l.EndsWith("Created Sheet|Room Schedule"))
        Using wb As New XLWorkbook(xlsx)
            Dim rows = wb.Worksheet("Room Schedule").RangeUsed().Rows().Select(Function(r) String.Join("|", r.Cells().Select(Function(c) c.GetString()))).ToList()
            Assert.Equal({"Room Schedule|", "Number|Name", "101|Office", "102|Meeting", "201|Store"}, rows)
        End Using
    End Sub
    ' The room schedule stands in three segments on sheet A101; splitting it into two deletes its last segment and
    ' its place on the sheet, and the split log says so.
    <Fact>
    Public Sub SplitScheduleIntoFewerSegmentsDeletesTheLast()
        Dim segments = String.Join("", Enumerable.Range(0, 3).Select(Function(n) "ScheduleSheetInstance" & vbTab & "id=" & (40 + n) & vbTab & "name=Room Schedule" & vbTab & "host=22" & vbTab & "ownerview=21" & vbTab & "loc=P " & n & " 1 0" & vbTab & "x.segment:i=" & n & vbLf))
        Dim doc = PluginSession.Open(sampleModel().Replace("x.nextfield:i=2", "x.nextfield:i=2" & vbTab & "x.segments:i=3") & segments)
        Dim logged As List(Of String()) = Nothing
        PluginSession.WhenShown("scheduleSplitForm", Sub(f)
                                                          PluginSession.Ctl(Of DataGridView)(f, "dgv").Rows(0).Selected = True
                                                          press(f, "cmdChangeSplit")
                                                      End Sub)
        PluginSession.WhenShown("InputLineForm", Sub(f)
                                                      PluginSession.Ctl(Of TextBox)(f, "TextBox1").Text = "2"
                                                      press(f, "cmdOK")
                                                  End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                         logged = gridRows(f)
                                                         press(f, "cmdOK")
                                                     End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.schedulesplit"))
        Assert.Equal(2, DirectCast(doc.GetElement(New ElementId(22)), ViewSchedule).GetSegmentCount())
        Assert.Equal({0, 1}, New FilteredElementCollector(doc).OfClass(GetType(ScheduleSheetInstance)).Cast(Of ScheduleSheetInstance)().Select(Function(s) s.SegmentIndex).OrderBy(Function(n) n))
        Assert.Equal({"Processing", "Deleting last segment"}, logged.Select(Function(r) r(0)))
    End Sub
    ' A folder of two families, a backup copy and a project file named .rfa, processed with "List family details", the preview,
    ' "Save to Category folders", "Prefix file names" and, with the ANZRS shared parameter file, "Add/Rename/Replace Pars"
    ' resolving all: each family is saved (its preview view set) and moved to the folder of its category, named with the
    ' category as its prefix (the shipped rename map), the report families.csv of the control folder lists each with its size,
    ' the project file is logged and left. The two Open buttons first copy the shipped rename map and text replacement
    ' workbook into the control folder and open them (in Excel: the desktop, not here).
    <Fact>
    Public Sub ProcessFilesSavesEachFamilyIntoItsCategoryFolder()
        PluginSession.Open()
        Dim dir = tempDir(), fams = Path.Combine(dir, "fams"), sorted = Path.Combine(dir, "sorted")
        Directory.CreateDirectory(fams)
        For Each n In {"Door A", "Window B", "Door A.0001"}
            File.WriteAllText(Path.Combine(fams, n & ".rfa"), "Document" & vbTab & "title=" & n & vbTab & "family=1" & vbLf &
                              "Family" & vbTab & "id=1" & vbTab & "name=" & vbTab & "x.ownerfamily:b=1" & vbTab & "x.familycategory:e=" & If(n = "Window B", -2100073, -2000023) & vbLf &
                              "ViewPlan" & vbTab & "id=2" & vbTab & "name=Ref. Level" & vbTab & "x.viewtype:s=FloorPlan" & vbLf)
        Next
        File.WriteAllText(Path.Combine(fams, "NotAFamily.rfa"), sampleModel())
        Dim log As String = Nothing, opened As New List(Of String)
        ' The run that the form's button starts: its log read and closed, then the form closed.
        Dim runLogged = Sub()
                            PluginSession.WhenShown("ErrorLogForm", Sub(f)
                                                                         log = PluginSession.Ctl(Of TextBox)(f, "TextBox1").Text
                                                                         press(f, "cmdOK")
                                                                     End Sub)
                            PluginSession.WhenShown("ProcessFilesForm", Sub(f) press(f, "Cancel"))
                            Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.ProcessFiles"))
                        End Sub
        PluginSession.WhenShown("ProcessFilesForm", Sub(f)
                                                         For Each c In Descendants(f).OfType(Of CheckBox)()
                                                             c.Checked = {"cbDet1", "cb3D", "cbSavedSort", "cbRename", "cbUpdPar"}.Contains(c.Name)
                                                         Next
                                                         PluginSession.Ctl(Of CheckBox)(f, "cbResolveNames").CheckState = CheckState.Indeterminate
                                                         PluginSession.Ctl(Of TextBox)(f, "tbDir").Text = fams
                                                         PluginSession.Ctl(Of TextBox)(f, "tbDirControl").Text = dir
                                                         PluginSession.Ctl(Of TextBox)(f, "tbSavefolder").Text = sorted
                                                         For Each b In {"cmdOpenRename", "cmdOpenReplaceText"}
                                                             opened.Add(Record.Exception(Sub() press(f, b))?.StackTrace)
                                                         Next
                                                         press(f, "cmdANZRS")
                                                         press(f, "cmdAll")
                                                     End Sub)
        runLogged()
        Assert.Equal({"Door A.0001.rfa", "NotAFamily.rfa"}, Directory.GetFiles(fams).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x))
        Assert.Equal({"Doors/Doors-Door A.rfa", "Windows/Windows-Window B.rfa"}, Directory.GetFiles(sorted, "*", SearchOption.AllDirectories).Select(Function(x) x.Substring(sorted.Length + 1)).OrderBy(Function(x) x))
        Assert.Contains("x.previewview:e=2", File.ReadAllLines(Path.Combine(sorted, "Doors", "Doors-Door A.rfa"))(0))
        Assert.All(opened, Sub(t) Assert.Contains("openFileInDefApp", t))
        Dim report = File.ReadAllLines(Path.Combine(dir, "families.csv")).Where(Function(l) l.EndsWith(",0KB,*")).Select(Function(l) Path.GetFileName(l)).OrderBy(Function(l) l)
        Assert.Equal({"Door A.rfa,0KB,*", "Window B.rfa,0KB,*"}, report)
        Assert.Contains("Processing 4 files.", log)
        Assert.Contains("NotAFamily.rfa is not a family file", log)
        Assert.Contains("Resolving all parameters", log)
        ' Run again (the model opened again) over the sorted folders, the families already prefixed, the save folder ending in
        ' "\" as the form's default does: each stays in place, nothing failed.
        PluginSession.Open()
        PluginSession.WhenShown("ProcessFilesForm", Sub(f)
                                                         For Each c In Descendants(f).OfType(Of CheckBox)()
                                                             c.Checked = {"cbSubdirectories", "cbSavedSort", "cbRename"}.Contains(c.Name)
                                                         Next
                                                         PluginSession.Ctl(Of TextBox)(f, "tbDir").Text = sorted
                                                         PluginSession.Ctl(Of TextBox)(f, "tbSavefolder").Text = winPath(sorted) & "\"
                                                         press(f, "cmdAll")
                                                     End Sub)
        runLogged()
        Assert.Equal({"Doors/Doors-Door A.rfa", "Windows/Windows-Window B.rfa"}, Directory.GetFiles(sorted, "*", SearchOption.AllDirectories).Select(Function(x) x.Substring(sorted.Length + 1)).OrderBy(Function(x) x))
        Assert.Contains("Processing 2 files.", log)
        Assert.DoesNotContain("FAILED", log)
    End Sub
    ' Family Specific Par Values from a scan whose families carry different parameters, one of them listed twice (two
    ' types): each family is a row of the control workbook, each value under its own parameter's column.
    <Fact>
    Public Sub ProcessFilesFamilyParValuesPutsEachValueUnderItsParameter()
        PluginSession.Open()
        Dim dir = tempDir()
        File.WriteAllText(Path.Combine(dir, "families.csv"), String.Join(vbCrLf, {"""Door.rfa"",Doors,Parameters,Height,2100",
            """Door.rfa"",Doors,Parameters,Width,900", """Door.rfa"",Doors,Parameters,Width,900", """Window.rfa"",Windows,Parameters,Width,1200", ""}))
        PluginSession.WhenShown("ParsSelectOrderForm", Sub(f)
                                                          press(f, "cmdAddAll")
                                                          press(f, "cmdOK")
                                                      End Sub)
        PluginSession.WhenShown("ProcessFilesForm", Sub(f)
                                                         PluginSession.Ctl(Of TextBox)(f, "tbDirControl").Text = dir
                                                         ' Pressed once this driver is done, so that the picker it shows is driven too.
                                                         f.BeginInvoke(Sub()
                                                                           Record.Exception(Sub() press(f, "cmdUsedFamPars"))
                                                                           press(f, "Cancel")
                                                                       End Sub)
                                                     End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.ProcessFiles"))
        Assert.Equal({"File|Height|Width", "Door.rfa|2100|900", "Window.rfa|NA|1200"}, sheetRows(Directory.GetFiles(dir, "exiFamParVals*").Single()).Select(Function(r) String.Join("|", r)))
    End Sub
    ' "Add/Rename/Replace Pars" with a fixpars sheet (a header row, then a row adding the user's shared parameter to the
    ' group that the sheet names and one adding a Yes/No project parameter to the "Automatic" group): the family gets each
    ' parameter, the first in that group, the second in no group (Other).
    <Fact>
    Public Sub ProcessFilesAddsTheSheetsSharedParameterToItsGroup()
        PluginSession.Open()
        Dim dir = tempDir(), fams = Path.Combine(dir, "fams"), spf = Path.Combine(dir, "shared.txt")
        Directory.CreateDirectory(fams)
        doorAFamily(fams)
        File.WriteAllText(spf, ("*META|VERSION|MINVERSION\nMETA|2|1\n*GROUP|ID|NAME\nGROUP|1|Doors\n*PARAM|GUID|NAME|DATATYPE|DATACATEGORY|GROUP|VISIBLE|DESCRIPTION|USERMODIFIABLE\n" &
                          "PARAM|1b2c3d4e-0000-4000-8000-000000000009|Hardware Set|TEXT||1|1||1\n").Replace("|", vbTab).Replace("\n", vbCrLf))
        Using wb As New XLWorkbook()
            Dim ws = wb.AddWorksheet("fixpars")
            For c = 1 To 15
                ws.Cell(1, c).Value = "Column " & c
            Next
            For Each kv In {"2:1:Add", "2:2:all", "2:9:Hardware Set", "2:11:Text", "2:12:Identity Data", "2:13:Yes",
                            "3:1:Add", "3:2:all", "3:5:YesNo", "3:9:Fire Exit", "3:11:Project Parameter", "3:12:Automatic", "3:13:Yes"}
                ws.Cell(CInt(kv.Split(":"c)(0)), CInt(kv.Split(":"c)(1))).Value = kv.Split(":"c)(2)
            Next
            wb.SaveAs(Path.Combine(dir, "fixpars.xlsx"))
        End Using
        PluginSession.WhenShown("ProcessFilesForm", Sub(f)
                                                         For Each c In Descendants(f).OfType(Of CheckBox)()
                                                             c.Checked = c.Name = "cbUpdPar"
                                                         Next
                                                         PluginSession.Ctl(Of TextBox)(f, "tbDir").Text = fams
                                                         PluginSession.Ctl(Of TextBox)(f, "tbDirControl").Text = winPath(dir) & "\"
                                                         PluginSession.Ctl(Of TextBox)(f, "tbsharedParFile").Text = spf
                                                         press(f, "cmdAll")
                                                     End Sub)
        PluginSession.WhenShown("ErrorLogForm", Sub(f) press(f, "cmdOK"))
        PluginSession.WhenShown("ProcessFilesForm", Sub(f) press(f, "Cancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.ProcessFiles"))
        Dim saved = File.ReadAllLines(Path.Combine(fams, "Door A.rfa"))(0)
        Assert.Contains("name:s=Hardware Set", saved)
        Assert.Contains("group:s=autodesk.group:identityData", saved)
        Assert.Matches("Fire Exit\tx\.fp\.\d+\.group:s=\t", saved)
    End Sub
    ' "List family details" in detail for a door family with a subcategory named Doors too (its key "Doors:Doors" the same as
    ' the category's): the report lists the family's subcategories and goes on to the visibility levels.
    <Fact>
    Public Sub ProcessFilesReportsTheDetailsOfAFamilyWithASubcategoryNamedAsItsCategory()
        PluginSession.Open()
        Dim dir = tempDir(), fams = Path.Combine(dir, "fams")
        Directory.CreateDirectory(fams)
        doorAFamily(fams, "Category|id=900|name=Doors|parent=OST_Doors\n")
        PluginSession.WhenShown("ProcessFilesForm", Sub(f)
                                                         For Each c In Descendants(f).OfType(Of CheckBox)()
                                                             c.Checked = {"cbDet1", "cbDet2"}.Contains(c.Name)
                                                         Next
                                                         PluginSession.Ctl(Of TextBox)(f, "tbDir").Text = fams
                                                         PluginSession.Ctl(Of TextBox)(f, "tbDirControl").Text = dir
                                                         press(f, "cmdAll")
                                                     End Sub)
        PluginSession.WhenShown("ErrorLogForm", Sub(f) press(f, "cmdOK"))
        PluginSession.WhenShown("ProcessFilesForm", Sub(f) press(f, "Cancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.ProcessFiles"))
        Dim report = File.ReadAllText(Path.Combine(dir, "families.csv"))
        Assert.Contains(",Doors,Subcategory:BuiltIn,Doors:Doors,RGB,", report)
        Assert.Contains(",Doors,Visibility Levels,", report)
    End Sub
    ' Upper case, the prefix and a replaced word, previewed and applied: each file is renamed once, a name that
    ' already starts with the prefix is left alone.
    <Fact>
    Public Sub ChangeFileNamesPreviewsThenRenames()
        PluginSession.Open()
        Dim dir = tempDir()
        For Each n In {"door single.rfa", "Wall basic.rfa", "ARU-KEEP.RFA"}
            File.WriteAllText(Path.Combine(dir, n), "x")
        Next
        Dim preview As List(Of String()) = Nothing
        PluginSession.WhenShown("filecaseForm", Sub(f)
                                                     PluginSession.Ctl(Of TextBox)(f, "tbdir").Text = dir
                                                     PluginSession.Ctl(Of RadioButton)(f, "rbCaseUpper").Checked = True
                                                     For Each c In Descendants(f).OfType(Of CheckBox)()
                                                         c.Checked = c.Name = "cbPrefix" OrElse c.Name = "cbReplace"
                                                     Next
                                                     PluginSession.Ctl(Of TextBox)(f, "tbPrefix").Text = "aru-"
                                                     PluginSession.Ctl(Of TextBox)(f, "tbFrom").Text = "basic"
                                                     PluginSession.Ctl(Of TextBox)(f, "tbTo").Text = "std"
                                                     PluginSession.Ctl(Of TextBox)(f, "tbSeps").Text = "1"
                                                     press(f, "cmdPreview")
                                                 End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                         preview = gridRows(f)
                                                         press(f, "cmdOK")
                                                     End Sub)
        PluginSession.WhenShown("filecaseForm", Sub(f) press(f, "Cancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.FileCase"))
        Assert.Equal({"door single.rfa|ARU-DOOR SINGLE.RFA", "Wall basic.rfa|ARU-WALL STD.RFA"}, preview.Take(2).Select(Function(r) String.Join("|", r)))
        Assert.Equal({"ARU-DOOR SINGLE.RFA", "ARU-KEEP.RFA", "ARU-WALL STD.RFA"}, Directory.GetFiles(dir).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x, StringComparer.Ordinal))
    End Sub
    ' An empty separator count is reported and the dialog shown again.
    <Fact>
    Public Sub ChangeFileNamesAsksAgainForAnEmptySeparatorCount()
        PluginSession.Open()
        PluginSession.WhenShown("filecaseForm", Sub(f)
                                                     PluginSession.Ctl(Of TextBox)(f, "tbdir").Text = tempDir()
                                                     PluginSession.Ctl(Of TextBox)(f, "tbSeps").Text = ""
                                                     press(f, "cmdPreview")
                                                 End Sub)
        PluginSession.WhenShown("filecaseForm", Sub(f) press(f, "Cancel"))
        Dim out = PluginSession.Run("ZentaDex.FileCase")
        Assert.Contains("is not a whole number", out)
        Assert.Contains("Succeeded", out)
    End Sub
    ' A central model opened with the workset set "Arch" of its control workbook: the worksets ticked in that column
    ' open, the others stay closed; with "<LastViewed>" the worksets open as last viewed (Site closed).
    <Theory, InlineData("Arch", "True False True"), InlineData("<LastViewed>", "True True False")>
    Public Sub WorksetFileOpenOpensTheSetsWorksets(setName As String, open As String)
        Dim doc = PluginSession.Open()
        Dim dir = tempDir(), central = Path.Combine(dir, "central.rvt"), control = Path.Combine(dir, "worksets.xlsx")
        File.WriteAllText(central, "Document" & vbTab & "title=central" & vbTab & "x.workshared:b=1" & vbTab & "x.central:b=1" & vbTab & "x.workset.1:s=Shared Levels" & vbTab & "x.workset.2:s=Furniture" & vbTab & "x.workset.3:s=Site" & vbTab & "x.workset.3.closed:b=1" & vbLf &
                          "Level" & vbTab & "id=2" & vbTab & "name=Level 1" & vbTab & "cat=OST_Levels" & vbTab & "x.elevation:d=0" & vbLf)
        Dim setNames As String() = Nothing
        Using wb As New XLWorkbook()
            Dim ws = wb.AddWorksheet("Sets")
            ws.Cell(1, 1).Value = "Workset" : ws.Cell(1, 2).Value = "Site only" : ws.Cell(1, 3).Value = "Arch"
            ws.Cell(2, 1).Value = "Shared Levels" : ws.Cell(2, 2).Value = "N" : ws.Cell(2, 3).Value = "Y"
            ws.Cell(3, 1).Value = "Furniture" : ws.Cell(3, 2).Value = "N" : ws.Cell(3, 3).Value = "N"
            ws.Cell(4, 1).Value = "Site" : ws.Cell(4, 2).Value = "Y" : ws.Cell(4, 3).Value = "Y"
            wb.SaveAs(control)
        End Using
        PluginSession.WhenShown("sharedFileOpenForm", Sub(f)
                                                           PluginSession.Ctl(Of TextBox)(f, "tbRvtPath").Text = central
                                                           PluginSession.Ctl(Of TextBox)(f, "tbControlFile").Text = control
                                                           PluginSession.Ctl(Of CheckBox)(f, "cbDetach").Checked = False
                                                           PluginSession.Ctl(Of CheckBox)(f, "cbLocal").Checked = False
                                                           Dim sets = PluginSession.Ctl(Of ComboBox)(f, "comboWorksetSet")
                                                           setNames = sets.Items.Cast(Of Object)().Select(Function(x) x.ToString()).ToArray()
                                                           sets.Text = setName
                                                           press(f, "cmdOpen")
                                                       End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.sharedFileOpen"))
        Assert.Equal({"<LastViewed>", "Site only", "Arch"}, setNames)
        Dim table = doc.Application.Documents.Cast(Of Document)().Last(Function(d) d.Title = "central").GetWorksetTable()
        Assert.Equal(open, String.Join(" ", {1, 2, 3}.Select(Function(i) table.GetWorkset(New WorksetId(i)).IsOpen)))
    End Sub
    ' The folder offered is the model's: the model is exported there to the NavisWorks file named after the project.
    <Fact>
    Public Sub NwcExportExportsTheModelNamedAfterTheProject()
        Dim doc = PluginSession.Open()
        PluginSession.WhenShown("DialogForm", Sub(f) DirectCast(f.AcceptButton, Button).PerformClick())
        Dim shown = PluginSession.Run("ZentaDex.NWCExport")
        Dim nwc = Path.GetFileNameWithoutExtension(doc.PathName) & ".nwc"
        Assert.Contains("Succeeded", shown)
        Assert.Matches("Exported .*" & nwc, shown)
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(doc.PathName), nwc)))
    End Sub

    ' DWG chosen, the dialog offers the model's folder (with the plug-in's "\"); the plan and the sheet picked, exported
    ' to the folder given: the export is handed the folder's name, which begins the name of each view's file, and the
    ' folder is kept for the next export.
    <Fact>
    Public Sub NamedExportExportsTheChosenViewsInTheChosenFormat()
        PluginSession.Open()
        ' No folder kept from an earlier export.
        If GetSetting("ZentaDex", "ExportName", "SaveAsPath") <> "" Then DeleteSetting("ZentaDex", "ExportName", "SaveAsPath")
        Dim dir = Path.Combine(tempDir(), "Job1")
        Directory.CreateDirectory(dir)
        Dim title As String = Nothing, offered As String = Nothing
        PluginSession.WhenShown("InputLineFormDropDown", Sub(f)
                                                              PluginSession.Ctl(Of ComboBox)(f, "comboBox1").Text = "DWG"
                                                              press(f, "cmdOK")
                                                          End Sub)
        PluginSession.WhenShown("ExportWithViewsForm", Sub(f)
                                                            title = f.Text
                                                            offered = PluginSession.Ctl(Of TextBox)(f, "tbExportFolder").Text
                                                            PluginSession.Ctl(Of TextBox)(f, "tbExportFolder").Text = dir
                                                            PluginSession.Ctl(Of RadioButton)(f, "radioButtonSelectView").Checked = True
                                                            ' Pressed once this driver is done, so the views dialog it opens is driven in turn.
                                                            f.BeginInvoke(Sub()
                                                                              press(f, "buttonSelectViews")
                                                                              press(f, "buttonSave")
                                                                          End Sub)
                                                        End Sub)
        PluginSession.WhenShown("viewSheetSetForm", Sub(f)
                                                         Descendants(f).OfType(Of CheckBox)().Single().Checked = True
                                                         For Each r As DataGridViewRow In Descendants(f).OfType(Of DataGridView)().Single().Rows
                                                             r.Selected = {"Level 1", "A101 - Ground Floor Plan"}.Contains(CStr(r.Cells(1).Value))
                                                         Next
                                                         Descendants(f).OfType(Of Button)().Single().PerformClick()
                                                     End Sub)
        Dim shown = PluginSession.Run("ZentaDex.ImportExport")
        Assert.Contains("Succeeded", shown)
        Assert.Equal("Export DWG", title)
        Assert.Equal(Path.GetTempPath() & "\", offered)
        Assert.DoesNotContain("cannot be exported", shown)
        Assert.Equal({"Job1-FloorPlan-Level 1.dwg", "Job1-Sheet - A101 - Ground Floor Plan.dwg"}, Directory.GetFiles(dir).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x))
        Assert.Equal(dir, GetSetting("ZentaDex", "ExportName", "SaveAsPath"))
    End Sub

    ' Image chosen: its options dialog exports the current view, at first use to the model's folder, named by the name
    ' template that the naming dialog saved (a prefix, then the view's name), as an image of the size asked in the type
    ' chosen. With the size left empty, OK says so and keeps the dialog open.
    <Fact>
    Public Sub NamedExportExportsTheCurrentViewAsAnImageNamedByTheTemplate()
        Dim dir = Path.GetDirectoryName(PluginSession.Open().PathName)
        If GetSetting("ZentaDex", "ExportName", "SaveAsPath") <> "" Then DeleteSetting("ZentaDex", "ExportName", "SaveAsPath")
        SaveSetting("ZentaDex", "ExportName", "Pre", "IMG-")
        SaveSetting("ZentaDex", "ExportName", "Par1", "View Name")
        PluginSession.WhenShown("InputLineFormDropDown", Sub(f)
                                                              PluginSession.Ctl(Of ComboBox)(f, "comboBox1").Text = "Image"
                                                              press(f, "cmdOK")
                                                          End Sub)
        PluginSession.WhenShown("ExportIMGOptionsForm", Sub(f)
                                                             PluginSession.Ctl(Of RadioButton)(f, "radioButtonCurrentView").Checked = True
                                                             PluginSession.Ctl(Of RadioButton)(f, "fitToOption").Checked = True
                                                             PluginSession.Ctl(Of TextBox)(f, "pixelValue").Text = ""
                                                             PluginSession.Ctl(Of ComboBox)(f, "noShadedCom").Text = "PNG"
                                                             press(f, "okButton")
                                                             Assert.True(f.Visible)
                                                             PluginSession.Ctl(Of TextBox)(f, "pixelValue").Text = "300"
                                                             press(f, "okButton")
                                                         End Sub)
        Dim shown = PluginSession.Run("ZentaDex.ImportExport")
        Assert.Contains("Succeeded", shown)
        Assert.Contains("whole number of pixels", shown)
        Using img = Drawing.Image.FromFile(Path.Combine(dir, "IMG-Level 1.png"))
            Assert.Equal({300, 300}, {img.Width, img.Height})
        End Using
    End Sub

    ' Selected views: each view's image is named by the name template (a prefix, then the view's name); a template that
    ' gives no name (a prefix alone, holding an inch mark) is reported and nothing is exported.
    <Fact>
    Public Sub ImageExportNamesEachSelectedViewByTheTemplate()
        PluginSession.Open()
        SaveSetting("ZentaDex", "ExportName", "comboDrop", "Plots")
        Dim export = Function(pre As String, par1 As String, dir As String) As String
                         SaveSetting("ZentaDex", "ExportName", "Pre", pre)
                         SaveSetting("ZentaDex", "ExportName", "Par1", par1)
                         PluginSession.WhenShown("InputLineFormDropDown", Sub(f)
                                                                               PluginSession.Ctl(Of ComboBox)(f, "comboBox1").Text = "Image"
                                                                               press(f, "cmdOK")
                                                                           End Sub)
                         PluginSession.WhenShown("ExportIMGOptionsForm", Sub(f)
                                                                              PluginSession.Ctl(Of TextBox)(f, "textboxSaveAs").Text = dir
                                                                              PluginSession.Ctl(Of RadioButton)(f, "radioButtonSelectView").Checked = True
                                                                              PluginSession.Ctl(Of ComboBox)(f, "noShadedCom").Text = "PNG"
                                                                              f.BeginInvoke(Sub()
                                                                                                press(f, "selectRange")
                                                                                                press(f, "okButton")
                                                                                            End Sub)
                                                                          End Sub)
                         PluginSession.WhenShown("viewSheetSetForm", Sub(f)
                                                                          Descendants(f).OfType(Of CheckBox)().Single().Checked = True
                                                                          For Each r As DataGridViewRow In Descendants(f).OfType(Of DataGridView)().Single().Rows
                                                                              r.Selected = CStr(r.Cells(1).Value) = "Level 1"
                                                                          Next
                                                                          Descendants(f).OfType(Of Button)().Single().PerformClick()
                                                                      End Sub)
                         Return PluginSession.Run("ZentaDex.ImportExport")
                     End Function
        Dim named = tempDir(), unnamed = tempDir()
        Assert.Contains("Succeeded", export("IMG-", "View Name", named))
        Assert.Equal({"IMG-Level 1.png"}, Directory.GetFiles(named).Select(Function(x) Path.GetFileName(x)))
        Dim shown = export("Plot 12""", "None", unnamed)
        DeleteSetting("ZentaDex", "ExportName", "comboDrop")
        Assert.Contains("is invalid for some reason", shown)
        Assert.Empty(Directory.GetFiles(unnamed))
    End Sub

    ' The scanner lists the projects and families of a folder (not backups, not other files); Update opens the chosen
    ' file (saved in 2019), sets its preview to its first sheet and saves it in this version. Scanned with version info,
    ' it lists the host's compound files by the release their BasicFileInfo stream names: one saved in 2019 or later by
    ' its Format, an older one by its Revit Build; Extended Information shows the 2019 one's build stamp and locale.
    <Fact>
    Public Sub FileVersionListsModelFilesAndUpdatesTheChosenOne()
        PluginSession.Open()
        Dim dir = tempDir()
        File.WriteAllText(Path.Combine(dir, "office.rvt"), sampleModel().Replace("activeview=20", "activeview=20" & vbTab & "x.format:s=2019"))
        File.WriteAllText(Path.Combine(dir, "door.rfa"), "Document" & vbTab & "title=door" & vbTab & "family=1" & vbLf)
        For Each f In {"old.rvt|Revit Build: Autodesk Revit 2019 (Build: 20180806_1515(x64))", "new.rvt|Format: 2019" & vbCrLf & "Build: 20180806_1515(x64)" & vbCrLf & "Locale when saved: ENU"}
            Using root = OpenMcdf.RootStorage.Create(Path.Combine(dir, f.Split("|"c)(0))), info = root.CreateStream("BasicFileInfo")
                Dim bytes = System.Text.Encoding.Unicode.GetBytes("Worksharing: Not enabled" & vbCrLf & f.Split("|"c)(1) & vbCrLf)
                info.Write(bytes, 0, bytes.Length)
            End Using
        Next
        File.WriteAllText(Path.Combine(dir, "door.0001.rfa"), "x")
        File.WriteAllText(Path.Combine(dir, "notes.txt"), "x")
        Dim listed As List(Of String()) = Nothing, scanned As List(Of String()) = Nothing
        PluginSession.WhenShown("RevitFileVersionForm", Sub(f)
                                                             PluginSession.Ctl(Of TextBox)(f, "tbDir").Text = dir
                                                             For Each c In {"cbProjects", "cbFamilies", "cbNoScan", "cbSub", "cbPreview", "cbExt"}
                                                                 PluginSession.Ctl(Of CheckBox)(f, c).Checked = c.Length > 5
                                                             Next
                                                             press(f, "cmdOK")
                                                             listed = gridRows(f)
                                                             Dim g = PluginSession.Ctl(Of DataGridView)(f, "dgFams")
                                                             g.ClearSelection()
                                                             For Each r As DataGridViewRow In g.Rows
                                                                 r.Selected = CStr(r.Cells(2).Value).EndsWith("office.rvt")
                                                             Next
                                                             press(f, "cmdUpdate")
                                                             PluginSession.Ctl(Of CheckBox)(f, "cbNoScan").Checked = False
                                                             PluginSession.Ctl(Of CheckBox)(f, "cbExt").Checked = True
                                                             press(f, "cmdOK")
                                                             scanned = gridRows(f)
                                                             press(f, "cmdCancel")
                                                         End Sub)
        Dim shown = PluginSession.Run("ZentaDex.revitFileVersion")
        Assert.Contains("Updated 1 files", shown)
        Assert.Equal({"door.rfa|Unchecked", "new.rvt|Unchecked", "office.rvt|Unchecked", "old.rvt|Unchecked"}, listed.Select(Function(r) r(0) & "|" & r(1)).OrderBy(Function(x) x))
        Assert.Equal({"new.rvt|2019", "old.rvt|Autodesk Revit 2019 (Build: 20180806_1515(x64))"}, scanned.Select(Function(r) r(0) & "|" & r(1)).OrderBy(Function(x) x))
        Assert.Equal({"20180806_1515(x64)", "ENU"}, scanned.Where(Function(r) r(0) = "new.rvt").Select(Function(r) {r(4), r(17)}).Single())
        Assert.Contains("x.previewview:e=21", File.ReadAllLines(Path.Combine(dir, "office.rvt"))(0))
        Assert.True(BasicFileInfo.Extract(Path.Combine(dir, "office.rvt")).IsSavedInCurrentVersion)
    End Sub
    ' The review form stays open beside the model, offering the project's title blocks and text styles for the clash
    ' sheets and asking for a report when the last one is gone. (Listing a report's clashes makes each one's preview
    ' image through WPF, which Mono lacks: the rest of the review, driven from that list, can't run here.)
    <Fact>
    Public Sub NavisWorksReviewOffersTheTitleBlocksAndAsksForAReport()
        Dim doc = PluginSession.Open(sampleModel() &
            "Family" & vbTab & "id=50" & vbTab & "name=A1 Title" & vbTab & "x.familycategory:e=-2100067" & vbLf &
            "FamilySymbol" & vbTab & "id=51" & vbTab & "name=A1" & vbTab & "cat=OST_TitleBlocks" & vbTab & "host=50" & vbLf &
            "TextNoteType" & vbTab & "id=52" & vbTab & "name=2.5mm Arial" & vbLf)
        ' The form takes the first open model with an active view as the user's: the models of earlier tests are closed.
        For Each other In doc.Application.Documents.Cast(Of Document)().Where(Function(d) d IsNot doc).ToList()
            other.Close(False)
        Next
        SaveSetting("ZentaDex", "nwcReview", "HtmlFile", Path.Combine(tempDir(), "gone.html"))
        Dim shown = PluginSession.Run("ZentaDex.nwcReview")
        Assert.Contains("File does not exist. Please browse to a Navis Works report file.", shown)
        Assert.Contains("Succeeded", shown)
        Dim sheets As String() = Nothing, styles As String() = Nothing
        PluginSession.Drive("nwcform", Sub(f)
                                           sheets = PluginSession.Ctl(Of ComboBox)(f, "comboSheets").Items.Cast(Of Object)().Select(Function(x) x.ToString()).ToArray()
                                           styles = PluginSession.Ctl(Of ComboBox)(f, "comboTextStyle").Items.Cast(Of Object)().Select(Function(x) x.ToString()).ToArray()
                                           press(f, "cmdCancel")
                                       End Sub)
        Assert.Equal({"A1 Title:A1", "A1 metric:A1"}, sheets)
        Assert.Equal({"2.5mm Arial"}, styles)
    End Sub
    ' Views with a note asked for a listed clash (the request that the Views button sends) in a model with no text style:
    ' the failure is reported, and the transaction that the request had started is rolled back and its progress bar
    ' closed.
    <Fact>
    Public Sub NavisWorksReviewRollsBackAFailedRequest()
        Dim doc = PluginSession.Open()
        For Each other In doc.Application.Documents.Cast(Of Document)().Where(Function(d) d IsNot doc).ToList()
            other.Close(False)
        Next
        PluginSession.Run("ZentaDex.nwcReview")
        PluginSession.Drive("nwcform", Sub(f)
                                           f.GetType().GetMethod("nwcMakeRequest", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                               Invoke(f, {"viewFind{{True{True{True{50{True{True{}5{"})
                                       End Sub)
        Dim open = False, progress = False
        PluginSession.OnUi(Sub()
                               open = doc.IsModifiable
                               progress = Application.OpenForms.Cast(Of Form)().Any(Function(f) f.GetType().Name = "ProgressForm")
                               Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "nwcform").Single().Close()
                           End Sub)
        Assert.Equal({False, False}, {open, progress})
    End Sub
    ' A script submitted to the server's folder: the job file carries its owner, start and priority, then the script.
    ' The submission then starts the log watcher ooWatcher.exe, which is no part of the project (it throws here). A run
    ' of the script (Process) looks for the host's process "Revit", which this session is not: RevitHostTests runs one.
    <Fact>
    Public Sub OutOfHoursSubmitsTheScriptToTheServerFolder()
        PluginSession.Open()
        Dim dir = tempDir(), submitted = Path.Combine(dir, "submitted")
        Directory.CreateDirectory(submitted)
        Dim script = Path.Combine(dir, "nightly.dat")
        File.WriteAllText(script, "process{export" & vbCrLf & "file{c:\temp\office.rvt" & vbCrLf & "exporttype{NWC" & vbCrLf & "export")
        PluginSession.WhenShown("outOfHoursForm", Sub(f)
                                                       PluginSession.Ctl(Of TextBox)(f, "tbControlFile").Text = winPath(script)
                                                       ' Pressed once this driver is done, so the submission dialog it opens is driven in turn.
                                                       f.BeginInvoke(Sub() press(f, "cmdSubmit"))
                                                   End Sub)
        PluginSession.WhenShown("outOfHoursSubmitForm", Sub(f)
                                                             PluginSession.Ctl(Of TextBox)(f, "tbSubFolder").Text = winPath(submitted)
                                                             PluginSession.Ctl(Of RadioButton)(f, "rbLow").Checked = True
                                                             PluginSession.Ctl(Of CheckBox)(f, "cbAsap").Checked = True
                                                             Assert.Throws(Of FileNotFoundException)(Sub() press(f, "cmdSubmit"))
                                                             press(f, "cmdCancel")
                                                         End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.outofhours"))
        Dim job = File.ReadAllLines(Path.Combine(submitted, "nightly.dat"))
        Assert.StartsWith("Owner{", job(0))
        Assert.Equal({"Start{ASAP", "Priority{Low", "process{export", "file{c:\temp\office.rvt", "exporttype{NWC", "export"}, job.Skip(1))
    End Sub
    ' The health check, with the settings the plug-in ships (copied in on first use), lists each measure with its
    ' total and its issues: the unplaced room, the wall type without a type mark, the views off sheets; the model's family
    ' is saved to a folder named after the model, in its folder. (The sample's door family is of doors here.)
    <Fact>
    Public Sub HealthCheckListsEachMeasureWithItsIssues()
        ' No settings copy left by an earlier run: the shipped ones are copied in.
        File.Delete(Path.Combine(Path.GetDirectoryName(GetType(FilesTests).Assembly.Location), "data", "HealthCheckSettings.xlsx"))
        Dim doc = PluginSession.Open(sampleModel().Replace("p.WALL_ATTR_WIDTH_PARAM@Width:d=0.65616797900262469", "p.WALL_ATTR_WIDTH_PARAM@Width:d=0.65616797900262469" & vbTab & "p.ALL_MODEL_TYPE_MARK:s=") &
            "Architecture.Room" & vbTab & "id=30" & vbTab & "name=" & vbTab & "cat=OST_Rooms" & vbTab & "level=3" & vbTab & "p.ROOM_NUMBER@Number:s=202" & vbTab & "p.ROOM_NAME@Name:s=Unplaced" & vbLf)
        Dim rows As Dictionary(Of String, String) = Nothing
        PluginSession.WhenShown("healthCheckForm", Sub(f)
                                                        rows = gridRows(f).GroupBy(Function(r) r(0)).ToDictionary(Function(g) g.Key, Function(g) g.First()(1) & "|" & g.First()(2))
                                                        f.Close()
                                                    End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.healthCheck"))
        Assert.Equal("4|1", rows("Rooms"))
        Assert.Equal("1|1", rows("TypeMark"))
        Assert.Equal("3|2", rows("Views"))
        Assert.Equal("0|0", rows("Groups"))
        Assert.True(rows.ContainsKey("No Worksets"))
        Assert.Equal("1|0", rows("Families"))
        Assert.True(File.Exists(Path.Combine(Path.ChangeExtension(doc.PathName, Nothing) & "-HealthCheckFamilies", "Single-Flush.rfa")))
    End Sub
    ' The multi-model health check run on the folder named, every check unticked and no families.
    Private Shared Sub multiHealthCheck(folder As String)
        PluginSession.WhenShown("healthCheckMultiForm", Sub(f)
                                                             PluginSession.Ctl(Of TextBox)(f, "tbDir").Text = folder
                                                             For Each c In Descendants(f).OfType(Of CheckBox)()
                                                                 c.Checked = False
                                                             Next
                                                             PluginSession.Ctl(Of RadioButton)(f, "rbNoFams").Checked = True
                                                             press(f, "cmdAll")
                                                         End Sub)
        Assert.Contains("openFileInDefApp", PluginSession.Run("ZentaDex.healthCheckMulti"))
    End Sub

    ' Each model of a folder checked in turn, the measures of all written to healthchk.xlsx in that folder (the run
    ' ends where the plug-in opens the workbook in Excel, which needs a desktop).
    <Fact>
    Public Sub MultiHealthCheckReportsEachModelOfAFolder()
        PluginSession.Open()
        Dim dir = tempDir()
        File.WriteAllText(Path.Combine(dir, "a.rvt"), sampleModel())
        File.WriteAllText(Path.Combine(dir, "b.rvt"), sampleModel() & "Architecture.Room" & vbTab & "id=30" & vbTab & "name=" & vbTab & "cat=OST_Rooms" & vbTab & "level=3" & vbTab & "p.ROOM_NUMBER@Number:s=202" & vbLf)
        multiHealthCheck(winPath(dir))
        Dim rows = sheetRows(Path.Combine(dir, "healthchk.xlsx"))
        Assert.Equal({"Category", "Total Items", "Issue Items"}, rows(0).Take(3))
        Assert.Equal({"a.rvt", "b.rvt"}, rows.Where(Function(r) r(0) = "File").Select(Function(r) Path.GetFileName(r(1))))
        Assert.Equal({"3|0", "4|1"}, rows.Where(Function(r) r(0) = "Rooms").Select(Function(r) r(1) & "|" & r(2)))
    End Sub
    ' The active model, lying in that folder, is checked as it is and stays open.
    <Fact>
    Public Sub MultiHealthCheckKeepsTheActiveModelOpen()
        Dim doc = PluginSession.Open()
        Dim dir = tempDir()
        PluginSession.OnUi(Sub() doc.SaveAs(Path.Combine(dir, "a.rvt")))
        multiHealthCheck(dir)
        Assert.True(doc.IsValidObject)
        Assert.Equal({"3|0"}, sheetRows(Path.Combine(dir, "healthchk.xlsx")).Where(Function(r) r(0) = "Rooms").Select(Function(r) r(1) & "|" & r(2)))
    End Sub
    ' With Purge ticked each model is closed keeping its purge: read again, it lacks its unused type.
    <Fact>
    Public Sub MultiHealthCheckKeepsEachModelsPurge()
        PluginSession.Open()
        Dim dir = tempDir(), model = Path.Combine(dir, "a.rvt")
        File.WriteAllText(model, sampleModel() & "WallType" & vbTab & "id=25" & vbTab & "name=Unused Wall" & vbTab & "cat=OST_Walls" & vbLf)
        PluginSession.WhenShown("healthCheckMultiForm", Sub(f)
                                                             PluginSession.Ctl(Of TextBox)(f, "tbDir").Text = winPath(dir)
                                                             For Each c In Descendants(f).OfType(Of CheckBox)()
                                                                 c.Checked = c.Name = "cbPurge"
                                                             Next
                                                             PluginSession.Ctl(Of RadioButton)(f, "rbNoFams").Checked = True
                                                             press(f, "cmdAll")
                                                         End Sub)
        Assert.Contains("openFileInDefApp", PluginSession.Run("ZentaDex.healthCheckMulti"))
        Assert.DoesNotContain("Unused Wall", File.ReadAllText(model))
        Assert.Contains("name=Generic - 200mm", File.ReadAllText(model))
    End Sub
    ' The settings workbook is opened for editing in Excel (no desktop here: the run ends there); when it is gone the
    ' user is told which file is missing.
    <Fact>
    Public Sub HealthCheckSettingsOpensTheSettingsWorkbook()
        PluginSession.Open()
        Dim settings = Path.Combine(Path.GetDirectoryName(GetType(FilesTests).Assembly.Location), "data", "HealthCheckSettings.xlsx")
        File.Copy(Path.Combine(Path.GetDirectoryName(settings), "sampleHealthCheckSettings.xlsx"), settings, True)
        Assert.Contains("openFileInDefApp", PluginSession.Run("ZentaDex.healthCheckSettings"))
        File.Delete(settings)
        Dim shown = PluginSession.Run("ZentaDex.healthCheckSettings")
        Assert.Contains("HealthCheckSettings.xlsx""does not exist", shown)
        Assert.Contains("Succeeded", shown)
    End Sub
    ' The ticked Performance Adviser rules are run and what they flag is listed in the find form (the stand-in host has
    ' the unused types rule only).
    <Fact>
    Public Sub CheckPerformanceListsWhatTheRulesFlag()
        PluginSession.Open(sampleModel() & "WallType" & vbTab & "id=25" & vbTab & "name=Unused Wall" & vbTab & "cat=OST_Walls" & vbLf)
        PluginSession.WhenShown("checkPerformanceForm", Sub(f)
                                                             press(f, "cmdChkAll")
                                                             press(f, "cmdOK")
                                                         End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.checkperformance"))
        Dim listed As List(Of String()) = Nothing
        PluginSession.Drive("FindForm", Sub(f)
                                            listed = gridRows(f)
                                            f.Close()
                                        End Sub)
        Assert.StartsWith("Project contains unused families and types", listed(0)(0))
        Assert.Equal({"Unused Wall", "25"}, {listed(1)(0), listed(1)(2)})
    End Sub
    ' Views on no sheet are offered for deletion, but for the active one and those matching an exclude pattern; the
    ' chosen ones are deleted.
    <Fact>
    Public Sub CleanupDeletesTheViewsOnNoSheetButTheExcluded()
        Dim doc = PluginSession.Open(sampleModel() &
            "ViewPlan" & vbTab & "id=25" & vbTab & "name=Level 2" & vbTab & "cat=OST_Views" & vbTab & "type=17" & vbTab & "level=3" & vbTab & "x.viewtype:s=FloorPlan" & vbLf &
            "ViewPlan" & vbTab & "id=26" & vbTab & "name=Keep Me" & vbTab & "cat=OST_Views" & vbTab & "type=17" & vbTab & "level=3" & vbTab & "x.viewtype:s=FloorPlan" & vbLf &
            "ViewPlan" & vbTab & "id=27" & vbTab & "name=Placed Plan" & vbTab & "cat=OST_Views" & vbTab & "type=17" & vbTab & "level=3" & vbTab & "x.viewtype:s=FloorPlan" & vbLf &
            "Viewport" & vbTab & "id=28" & vbTab & "name=" & vbTab & "host=27" & vbTab & "ownerview=21" & vbTab & "loc=P 0.5 0.5 0 0" & vbLf)
        PluginSession.WhenShown("CleanupForm", Sub(f)
                                                    For Each c In Descendants(f).OfType(Of CheckBox)()
                                                        c.Checked = c.Name = "cbNonSheetViews"
                                                    Next
                                                    PluginSession.Ctl(Of TextBox)(f, "tbViews").Text = "keep*"
                                                    PluginSession.Ctl(Of TextBox)(f, "tbIncViews").Text = ""
                                                    press(f, "cmdDelete")
                                                End Sub)
        Dim offered As List(Of String()) = Nothing
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                         offered = gridRows(f)
                                                         Descendants(f).OfType(Of DataGridView)().First().SelectAll()
                                                         press(f, "cmdOK")
                                                     End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.cleanup"))
        Assert.Equal({"Room Schedule", "Level 2"}, offered.Select(Function(r) r(1)))
        Assert.Equal({"Level 1", "Ground Floor Plan", "Keep Me", "Placed Plan"}, New FilteredElementCollector(doc).OfClass(GetType(Autodesk.Revit.DB.View)).Select(Function(v) v.Name))
    End Sub
    ' Auto Purge deletes the types that nothing uses (what the host's purge rule lists), pass after pass, and tells how
    ' many went: never a system family's last type of its kind, and an unplaced family with its types.
    <Fact>
    Public Sub AutoPurgeDeletesTheUnusedTypes()
        Dim doc = PluginSession.Open(sampleModel() &
            "WallType" & vbTab & "id=25" & vbTab & "name=Unused Wall" & vbTab & "cat=OST_Walls" & vbLf &
            "FamilySymbol" & vbTab & "id=26" & vbTab & "name=Unused Door" & vbTab & "cat=OST_Doors" & vbTab & "host=10" & vbLf &
            "ViewFamilyType" & vbTab & "id=80" & vbTab & "name=Unused Ceiling Plan" & vbTab & "x.viewfamily:s=CeilingPlan" & vbLf)
        Dim shown = PluginSession.Run("ZentaDex.autopurge")
        ' The three and the sample's unplaced title block family A1 metric with its type; its other view types, each the last
        ' of its kind, and its viewport type stay.
        Assert.Contains("Deleted 5 items.", shown)
        Dim left = New FilteredElementCollector(doc).WhereElementIsElementType().Select(Function(t) t.Name).ToList()
        Assert.Equal({"Generic - 200mm", "0915 x 2134mm", "Floor Plan", "Ceiling Plan", "Building Elevation", "Building Section", "Drafting View", "3D View", "Title w Line"}, left)
        Assert.Equal({"Single-Flush"}, New FilteredElementCollector(doc).OfClass(GetType(Family)).Select(Function(f) f.Name))
    End Sub
    ' Group Cleanup lists the group types with their instance counts (used ones first); the chosen ones are ungrouped,
    ' their members kept, and the types deleted.
    <Fact>
    Public Sub GroupCleanupUngroupsAndDeletesTheChosenTypes()
        Dim doc = PluginSession.Open(sampleModel() &
            "GroupType" & vbTab & "id=25" & vbTab & "name=Unused Group" & vbLf &
            "GroupType" & vbTab & "id=26" & vbTab & "name=Bath" & vbLf &
            "Group" & vbTab & "id=27" & vbTab & "name=" & vbTab & "type=26" & vbTab & "level=2" & vbTab & "loc=P 5 5 0 0" & vbLf &
            "Wall" & vbTab & "id=28" & vbTab & "name=Generic - 200mm" & vbTab & "cat=OST_Walls" & vbTab & "type=4" & vbTab & "level=2" & vbTab & "loc=C Line 2 2 0 8 2 0" & vbTab & "x.group:e=27" & vbLf)
        Dim listed As List(Of String()) = Nothing
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                         listed = gridRows(f)
                                                         Descendants(f).OfType(Of DataGridView)().First().SelectAll()
                                                         press(f, "cmdOK")
                                                     End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) press(f, "cmdOK"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.groupCleanup"))
        Assert.Equal({"26|Bath|1", "25|Unused Group|0"}, listed.Select(Function(r) String.Join("|", r.Take(3))))
        Assert.Empty(New FilteredElementCollector(doc).OfClass(GetType(Group)).ToElements())
        Assert.Empty(New FilteredElementCollector(doc).OfClass(GetType(GroupType)).ToElements())
        Assert.Equal(ElementId.InvalidElementId, doc.GetElement(New ElementId(28)).GroupId)
    End Sub
    ' DB Link Auto keeps the database of each direction in the project information, then hands the export one to the
    ' DBLink runner (dbautorun.exe), which is no part of this checkout.
    <Fact>
    Public Sub DbLinkAutoKeepsTheExportDatabaseInTheProjectInformation()
        Dim doc = PluginSession.Open()
        PluginSession.WhenShown("dbAutoForm", Sub(f)
                                                   PluginSession.Ctl(Of TextBox)(f, "tbExportDB").Text = "Proj"
                                                   press(f, "cmdExport")
                                               End Sub)
        Assert.Contains("dblinkAuto stopped: System.ComponentModel.Win32Exception: Cannot find the specified file", PluginSession.Run("ZentaDex.dblinkAuto"))
        Dim info = New FilteredElementCollector(doc).OfCategory(BuiltInCategory.OST_ProjectInformation).First()
        Assert.Equal("export{ODBC{Proj", info.LookupParameter("ZentaDex-DBLinkExport").AsString())
    End Sub
    ' Import/Export Line Patterns writes each pattern, by name, with its segments' lengths (mm) and types, under a
    ' header of one cell a column, to the workbook named in its dialog; it then opens the workbook in its program,
    ' which a document can't be opened in here.
    <Fact>
    Public Sub LinesImportExportsEachPatternWithItsSegments()
        PluginSession.Open(sampleModel() &
            "LinePatternElement" & vbTab & "id=25" & vbTab & "name=Dash Dot" & vbTab & "x.segments:s=Dash 0.02;Space 0.01;Dot 0;Space 0.01" & vbLf &
            "LinePatternElement" & vbTab & "id=26" & vbTab & "name=Center" & vbTab & "x.segments:s=Dash 0.03;Space 0.01" & vbLf)
        Dim book = Path.Combine(tempDir(), "lines.xlsx")
        PluginSession.WhenShown("ImpExpMatWallLineForm", Sub(f)
                                                              PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = winPath(book)
                                                              press(f, "cmdExport")
                                                          End Sub)
        Assert.Contains("LinesImport stopped: System.ComponentModel.Win32Exception", PluginSession.Run("ZentaDex.LinesImport"))
        Dim rows = sheetRows(book)
        Assert.Equal({"Name", "Delete", "Rename", "Length1", "Type1"}, rows(0).Take(5))
        ' One Length/Type pair a pair of the table's columns (grown to five pairs for the longest pattern's four).
        Assert.Equal("Type5", rows(0).Last())
        Assert.Equal({"Center", "", "", "9.144", "Dash", "3.048", "Space"}, rows(1).Take(7))
        Assert.Equal({"Dash Dot", "", "", "6.096", "Dash", "3.048", "Space", "0", "Dot", "3.048", "Space"}, rows(2).Take(11))
    End Sub
    ' Its import deletes the patterns that the sheet marks for delete, with Delete ticked; its log lists the counts.
    <Fact>
    Public Sub LinesImportDeletesThePatternsMarkedForDelete()
        Dim doc = PluginSession.Open(sampleModel() &
            "LinePatternElement" & vbTab & "id=25" & vbTab & "name=Dash Dot" & vbTab & "x.segments:s=Dash 0.02;Space 0.01;Dot 0;Space 0.01" & vbLf &
            "LinePatternElement" & vbTab & "id=26" & vbTab & "name=Center" & vbTab & "x.segments:s=Dash 0.03;Space 0.01" & vbLf)
        Dim csv = Path.Combine(tempDir(), "lines.csv")
        File.WriteAllLines(csv, {"Name,Delete,Rename,Length1,Type1,Length2,Type2", "Center,1,,9.144,Dash,3.048,Space"})
        PluginSession.WhenShown("ImpExpMatWallLineForm", Sub(f)
                                                              PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = winPath(csv)
                                                              PluginSession.Ctl(Of CheckBox)(f, "cbDelete").Checked = True
                                                              press(f, "cmdAddUpd")
                                                          End Sub)
        Dim logged As List(Of String()) = Nothing
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                         logged = gridRows(f)
                                                         press(f, "cmdOK")
                                                     End Sub)
        PluginSession.WhenShown("ImpExpMatWallLineForm", Sub(f) press(f, "cmdCancel"))
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.LinesImport"))
        Assert.Equal({"Dash Dot"}, New FilteredElementCollector(doc).OfClass(GetType(LinePatternElement)).Select(Function(e) e.Name))
        Assert.Contains(logged, Function(r) r(0) = "Deletion Count" AndAlso r(1) = "1")
    End Sub
    ' Save Groups lists the model and detail groups for the group tool (rvtGroups.exe, no part of this checkout), which
    ' it starts on the Groups folder that it makes in the project's folder.
    <Fact>
    Public Sub SaveGroupsMakesTheGroupsFolderForTheGroupTool()
        Dim doc = PluginSession.Open(sampleModel() &
            "GroupType" & vbTab & "id=25" & vbTab & "name=Bath" & vbLf &
            "Group" & vbTab & "id=26" & vbTab & "name=" & vbTab & "type=25" & vbTab & "level=2" & vbTab & "loc=P 5 5 0 0" & vbLf)
        Dim dir = tempDir()
        doc.SaveAs(Path.Combine(dir, "project.rvt"))
        Assert.Contains("grpsProc stopped: System.IO.FileNotFoundException", PluginSession.Run("ZentaDex.grpsProc"))
        Assert.Equal(Path.Combine(dir, "Groups"), Directory.GetDirectories(dir).Single())
    End Sub
End Class
