Imports ClosedXML.Excel

''' <summary>
''' Command group 5 (import/export, files, health, cleanup), run as their ribbon buttons run them.
''' </summary>
Public Class FilesTests

    Private Shared Function tempDir() As String
        Dim d = Path.Combine(Path.GetTempPath(), "zentadex-files-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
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
        Dim all = New List(Of Control)
        Dim walk As Action(Of Control) = Sub(c)
                                             all.Add(c)
                                             For Each x As Control In c.Controls
                                                 walk(x)
                                             Next
                                         End Sub
        walk(f)
        all.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("*")).Text = file
        DirectCast(f.AcceptButton, Button).PerformClick()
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
        Assert.Equal({"UniqueID", "Name", "Number"}, rows(0).Take(3))
        Assert.Equal({"uid-14", "Office", "101"}, rows(1).Take(3))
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
        PluginSession.Open()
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
            Assert.Equal({"AutoGengroupheader1", "uid-12", "uid-13", "AutoGengrouptotal1", "AutoGengrandtotal"}, data.Select(Function(r) r(0)))
            Assert.Equal("Doors of 0915 x 2134mm", data(0)(1))
            Assert.Equal("101-1", data(1)(4))
            Assert.Equal({"Total for 0915 x 2134mm - Count 2", "2"}, {data(3)(1), data(3)(6)})
        End Using
    End Sub
    ' The project's settings objects, each with its properties, written to the plug-in's log (revit.log in its temp
    ' folder), which the command starts afresh.
    <Fact>
    Public Sub ImportExportSettingsLogsTheProjectSettings()
        PluginSession.Open()
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.importExportSettings"))
        Dim log = File.ReadAllLines(Path.Combine(Path.GetTempPath(), "revit.log"))
        Assert.Equal({"AreaVolumeSettings", "EnergyDataSettings", "DuctSettings", "DuctSizeSettings", "ElectricalSetting", "PipeSettings", "StructuralSettings"},
                     log.Where(Function(l) l.EndsWith("Settings") OrElse l.EndsWith("Setting")))
        Assert.Contains("-- ComputeVolumes,", log)
    End Sub
End Class
