''' <summary>
''' The commands of families, parameters, materials, walls and the architect's schedules, run as their ribbon buttons
''' run them (group 4).
''' </summary>
Public Class FamiliesTests

    ' ---- models ----

    ' A model file line: its fields, tab-separated.
    Private Shared Function ln(ParamArray fields As String()) As String
        ' Every line, fields included, ends with a bare LF. Callers can concatenate several
        ' results into one model text and still get one record per line, and a trailing empty
        ' field leaves a trailing tab before that LF.
        Return String.Join(vbTab, fields) & vbLf
    End Function

    ' The sample model with more document values (x.<key>:<t>=<value>) and more element lines.
    Private Shared Function sample(docValues As String(), Optional lines As String = "") As String
        ' Reads the sample model that sits beside the test assembly, so each call starts from the
        ' same text, whatever an earlier test opened or changed.
        Dim text = File.ReadAllText(Path.Combine(Path.GetDirectoryName(GetType(FamiliesTests).Assembly.Location), "sample.model"))
        ' The extra document values are spliced in right after "activeview=20", tab-separated, so
        ' they join the sample's Document line. With an empty array the text is unchanged. If the
        ' sample ever lacked that exact token, the values would be dropped without an error. The
        ' element lines are then appended after the whole file.
        Return text.Replace("activeview=20", String.Join(vbTab, {"activeview=20"}.Concat(docValues))) & lines
    End Function

    ' A family document's model with its view (active), more document values and element lines.
    Private Shared Function family(title As String, docValues As String(), Optional lines As String = "") As String
        ' The fixed fields are concatenated with the extra values and turned into an array so that
        ' they reach the ParamArray of ln as separate fields. The view with id 1 is the one that
        ' activeview=1 names.
        Return ln({"Document", "title=" & title, "family=1", "activeview=1"}.Concat(docValues).ToArray()) &
            ln("ViewPlan", "id=1", "name=Ref. Level", "cat=OST_Views", "x.viewtype:s=FloorPlan") & lines
    End Function

    ' The temporary folder as a path of this machine (the tests' TMPDIR ends in "\" for the plug-in's Windows paths).
    Private Shared ReadOnly tmp As String = Path.GetFullPath(Path.GetTempPath())

    ''' <summary>
    ''' The same GUID is used in the model's shared parameter elements, in the room or instance
    ''' values tagged with it, and in the shared parameter file written by userSharedFile. The tests
    ''' depend on all three matching.
    ''' </summary>
    Private Const guid1 = "1b2c3d4e-0000-4000-8000-000000000001"

    ' A door family's parameters: Width (type, length) and Finish (instance, text); its types 0915 and 0810.
    Private Shared ReadOnly doorTypes As String() = {"x.fp.ids:E=50 51", "x.fp.50.name:s=Width", "x.fp.50.storage:i=2",
        "x.fp.50.spec:s=autodesk.spec.aec:length-2.0.0", "x.fp.50.inst:b=0", "x.fp.51.name:s=Finish", "x.fp.51.storage:i=3",
        "x.fp.51.spec:s=autodesk.spec:spec.string-2.0.0", "x.fp.51.inst:b=1",
        "x.ft.ids:E=60 61", "x.ft.60.name:s=0915", "x.ft.60.v50:d=3", "x.ft.61.name:s=0810", "x.ft.61.v50:d=2.5"}

    ' A shared parameter file of the user's with one text parameter, attached as the user attaches it.
    Private Shared Sub userSharedFile(doc As Document, name As String, parGuid As String)
        ' The GUID in the name gives each call its own file, so tests that write shared parameter
        ' files never share or overwrite one.
        Dim spf = Path.Combine(tmp, "zentadex-shared-" & Guid.NewGuid().ToString("N") & ".txt")
        ' The file is built with ln, so every record is tab-separated as the shared parameter
        ' format needs. The PARAM row's GROUP column "1" points at the GROUP row with ID 1, which
        ' is why the parameter falls in the group "Finishes" that KeyParamMapper's test later
        ' picks.
        File.WriteAllText(spf, ln("*META", "VERSION", "MINVERSION") & ln("META", "2", "1") & ln("*GROUP", "ID", "NAME") & ln("GROUP", "1", "Finishes") &
            ln("*PARAM", "GUID", "NAME", "DATATYPE", "DATACATEGORY", "GROUP", "VISIBLE", "DESCRIPTION", "USERMODIFIABLE") &
            ln("PARAM", parGuid, name, "TEXT", "", "1", "1", "", "1"))
        ' The file is attached through the document's Application, as a user would attach it, so
        ' the commands find the parameter through the ordinary shared parameter file setting.
        doc.Application.SharedParametersFilename = spf
    End Sub

    ' Notepad, as the user's machine has it: here a script on the PATH that notes the files it was given, in the file
    ' answered.
    Private Shared ReadOnly programs As String = Path.Combine(tmp, "zentadex-programs-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Builds the fake notepad at most once per test run, because the folder name holds a GUID
    ''' fixed when the shared field was first set. It returns the path of the log that the script
    ''' appends to.
    ''' </summary>
    Private Shared Function opened() As String
        Dim log = Path.Combine(programs, "opened.txt")
        ' Once the folder exists, the script and the PATH change are already in place, so only the
        ' log path is returned. The log keeps growing across calls, which is why its reader
        ' searches it for the one path it expects.
        If Directory.Exists(programs) Then Return log
        Directory.CreateDirectory(programs)
        For Each prog In {"notepad"}
            ' The shell script appends all of its arguments, as one line, to the log. Opening a
            ' file in "notepad" therefore leaves that file's path in the log instead of showing a
            ' window.
            File.WriteAllText(Path.Combine(programs, prog), "#!/bin/sh" & vbLf & "echo ""$@"" >> " & log & vbLf)
            ' The test waits for chmod to finish so that the script is executable before anything
            ' can try to run it.
            Process.Start("chmod", "+x " & Path.Combine(programs, prog)).WaitForExit()
        Next
        ' The folder is put in front of the existing PATH so that this notepad is found before any
        ' other program of the same name.
        Environment.SetEnvironmentVariable("PATH", programs & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Return log
    End Function

    ' ---- reading back ----

    Private Shared Function boundNames(doc As Document) As List(Of String)
        ' Collects the names of the document's bound project parameters, in the order the binding
        ' map's iterator gives them.
        Dim names As New List(Of String)
        ' The forward iterator walks the ParameterBindings map, whose keys are the parameter
        ' definitions, so Key.Name gives the parameter's name.
        Dim it = doc.ParameterBindings.ForwardIterator()
        While it.MoveNext()
            names.Add(it.Key.Name)
        End While
        Return names
    End Function

    ''' <summary>
    ''' Reads a parameter the way a user sees it. It returns Nothing when the element has no such
    ''' parameter, which callers often turn into "" with If(…, "").
    ''' </summary>
    Private Shared Function param(e As Element, name As String) As String
        Dim p = e.LookupParameter(name)
        ' Text parameters give their raw string. Every other storage type gives its formatted
        ' value string, so a number comes back with the document's display formatting and not as
        ' the internal value.
        Return If(p Is Nothing, Nothing, If(p.StorageType = StorageType.String, p.AsString(), p.AsValueString()))
    End Function

    ' Runs the command as its button does; it must succeed (what it printed is shown when not).
    Private Shared Function run(command As String) As String
        ' Calls the command by its full "ZentaDex." name, as the ribbon button does, and captures
        ' everything the session printed.
        Dim out = PluginSession.Run("ZentaDex." & command)
        ' The run counts as passing only when the output has the exact "<command>: Succeeded"
        ' line. On failure the whole output becomes the assertion message.
        Assert.True(out.Contains("ZentaDex." & command & ": Succeeded"), out)
        Return out
    End Function

    ' Runs the command as its button does, which stops where something of the desktop is called (a file opened in its
    ' program, which this machine lacks).
    Private Shared Sub runStopsAt(command As String, where As String)
        ' Used for exports, where the command ends by trying to open the written file in its
        ' default program.
        Dim out = PluginSession.Run("ZentaDex." & command)
        ' Both the "stopped" line and the named location must appear. A run that stopped anywhere
        ' else, or that succeeded, fails the test.
        Assert.True(out.Contains("ZentaDex." & command & " stopped") AndAlso out.Contains(where), out)
    End Sub

    ' ---- forms ----

    ' A button pressed as a user clicks it (it takes the focus).
    Private Shared Sub press(f As Form, button As String)
        ' Finds the button on the form by name. Ctl is typed, so a control of that name but of
        ' another kind does not match.
        Dim b = PluginSession.Ctl(Of Button)(f, button)
        ' Focus moves to the button before the click fires, as it would with a mouse click, so
        ' code that reacts to the focus changing runs before the button's own handler.
        f.ActiveControl = b
        b.PerformClick()
    End Sub

    ''' <summary>
    ''' Reads a grid as text: one string per row, cell values joined with "|". A Nothing cell value
    ''' becomes an empty string, which gives runs such as "||" in the expected rows.
    ''' </summary>
    Private Shared Function rows(f As Form, Optional grid As String = "DataGridView") As List(Of String)
        ' The placeholder new row at the end of an editable grid is skipped, so only real rows are
        ' compared.
        Return PluginSession.Ctl(Of DataGridView)(f, grid).Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))).ToList()
    End Function

    ' The next grid form (a log or a list): its rows are kept in the list given; the rows holding the text to pick
    ' are selected; then its button is pressed.
    Private Shared Function whenGrid(Optional pick As String = Nothing, Optional button As String = "cmdOK") As List(Of String)
        ' The returned list is empty at first. It is filled only when the form shows during a
        ' later run, so callers must register this before calling run and read the list
        ' afterwards.
        Dim kept As New List(Of String)
        ' Handlers registered for the same form name stand for its successive showings, so tests
        ' register them in the order the forms are expected to appear.
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                       ' The rows are copied before any selection or button
                                                       ' press, so the list keeps what the form first
                                                       ' showed.
                                                       kept.AddRange(rows(f))
                                                       Dim grid = PluginSession.Ctl(Of DataGridView)(f, "DataGridView")
                                                       ' The existing selection is cleared only when
                                                       ' something is to be picked. With no pick, the grid
                                                       ' keeps whatever selection it opened with.
                                                       If pick IsNot Nothing Then grid.ClearSelection()
                                                       For Each r As DataGridViewRow In grid.Rows
                                                           ' The row text is matched as a substring, so every
                                                           ' row containing the pick is selected. For example,
                                                           ' a pick of "Finishes" selects the row that holds
                                                           ' that group's name. The grid's row index lines up
                                                           ' with the list because the placeholder new row
                                                           ' always comes last.
                                                           If pick IsNot Nothing AndAlso rows(f)(r.Index).Contains(pick) Then r.Selected = True
                                                       Next
                                                       ' After the rows are read and picked, the chosen
                                                       ' button closes the form. "cmdOK" accepts and
                                                       ' "cmdCancel" declines.
                                                       press(f, button)
                                                   End Sub)
        Return kept
    End Function

    ' The next message log (ErrorLogForm): its text is kept in the list given, then OK is pressed.
    Private Shared Function whenLog() As List(Of String)
        ' Holds a single entry per showing of the log form: the whole text of its text box, which
        ' tests often compare after Trim.
        Dim kept As New List(Of String)
        PluginSession.WhenShown("ErrorLogForm", Sub(f)
                                                   ' The message text box is read before OK is pressed,
                                                   ' while the form still holds it.
                                                   kept.Add(PluginSession.Ctl(Of TextBox)(f, "TextBox1").Text)
                                                   press(f, "cmdOK")
                                               End Sub)
        Return kept
    End Function

    ' ---- parameters ----

    <Fact>
    Public Sub ParDeleterRemovesTheProjectParametersNamedZentaDex()
        ' Revised_ZentaDex is a shared project parameter (as the plug-in makes its own), Fire Rating the user's.
        Dim doc = PluginSession.Open(sample({"x.bind|:Revised_ZentaDex:s=instance", "x.bindcats|:Revised_ZentaDex:E=-2000160", "x.guid|:Revised_ZentaDex:s=" & guid1,
                                            "x.bind|:Fire Rating:s=instance", "x.bindcats|:Fire Rating:E=-2000160"},
                                           ln("SharedParameterElement", "id=30", "name=Revised_ZentaDex", "x.guid:s=" & guid1)))
        ' The grid handler is registered before the run so that it catches the command's log.
        Dim log = whenGrid()
        run("parDeleter")
        ' Only the user's parameter is left bound, so the deletion chooses parameters by their
        ' ZentaDex name and not by whether they are shared.
        Assert.Equal({"Fire Rating"}, boundNames(doc))
        ' The log row joins its cells with "|": the action, then the parameter's name.
        Assert.Contains("Deleted ZentaDex parameter|Revised_ZentaDex", log)
    End Sub

    ''' <summary>
    ''' The model adds a key schedule of rooms whose key parameter is "Room Style", and gives the
    ''' office the key value "Open Plan" next to its room name.
    ''' </summary>
    <Fact>
    Public Sub KeyParamMapperCopiesEachElementsKeyValueIntoATextParameter()
        Dim doc = PluginSession.Open(sample({}, ln("ViewSchedule", "id=31", "name=Room Styles", "cat=OST_Views", "x.viewtype:s=Schedule",
                                                    "x.category:s=OST_Rooms", "x.keyschedule:b=1", "x.keyparameter:s=Room Style")).
                                     Replace("p.ROOM_NAME@Name:s=Office", "p.ROOM_NAME@Name:s=Office" & vbTab & "p:Room Style:s=Open Plan"))
        ' The shared parameter file is attached before the run. The new parameter is written into
        ' it, and the group is then chosen from the grid that follows.
        userSharedFile(doc, "Finish Code", guid1)
        PluginSession.WhenShown("keyParamMapperForm", Sub(f)
                                                         ' With prefix "K_", no suffix and spaces replaced by
                                                         ' "_", the key parameter "Room Style" becomes
                                                         ' "K_Room_Style", the name checked below.
                                                         PluginSession.Ctl(Of TextBox)(f, "tbPrefix").Text = "K_"
                                                         PluginSession.Ctl(Of TextBox)(f, "tbSuffix").Text = ""
                                                         PluginSession.Ctl(Of TextBox)(f, "tbRepFrm").Text = " "
                                                         PluginSession.Ctl(Of TextBox)(f, "tbRepTo").Text = "_"
                                                         ' Only the first row of the form's grid is selected.
                                                         ' The model has a single key schedule.
                                                         PluginSession.Ctl(Of DataGridView)(f, "dgView").Rows(0).Selected = True
                                                         press(f, "cmdCreate")
                                                     End Sub)
        ' The new parameter goes into the user's shared parameter file, in the group the user picks.
        whenGrid("Finishes")
        ' The second grid is the command's log of updated values.
        Dim log = whenGrid()
        run("keyParamMapper")
        ' Element 14 is the office. Its new text parameter holds the key value copied from "Room
        ' Style".
        Assert.Equal("Open Plan", param(doc.GetElement(New ElementId(14)), "K_Room_Style"))
        ' The log row lists the action, the room's name, "to:" and the copied value, as separate
        ' cells.
        Assert.Contains("Updated value for|Office|to: Open Plan", log)
    End Sub

    ''' <summary>
    ''' A key schedule whose category, furniture, has no placed elements in the sample model.
    ''' </summary>
    <Fact>
    Public Sub KeyParamMapperStopsAtAKeyScheduleWhoseCategoryHasNoElements()
        Dim doc = PluginSession.Open(sample({}, ln("ViewSchedule", "id=31", "name=Furniture Styles", "cat=OST_Views", "x.viewtype:s=Schedule",
                                                    "x.category:s=OST_Furniture", "x.keyschedule:b=1", "x.keyparameter:s=Style")))
        PluginSession.WhenShown("keyParamMapperForm", Sub(f)
                                                         ' The schedule is chosen and Create pressed, as in
                                                         ' the passing case, so any stop comes from the
                                                         ' command's own check and not from the form.
                                                         PluginSession.Ctl(Of DataGridView)(f, "dgView").Rows(0).Selected = True
                                                         press(f, "cmdCreate")
                                                     End Sub)
        ' Still answers the grid the command shows after the form (OK is pressed), so the run is
        ' not left waiting on it.
        whenGrid()
        ' The run still reports success. The message is printed to the output, which run returns.
        Assert.Contains("[ZentaDex] No instance items of category Furniture exist in this project.", run("keyParamMapper"))
        ' No parameter with "Style" in its name is bound afterwards, so stopping at the missing
        ' elements leaves the project unchanged.
        Assert.DoesNotContain(boundNames(doc), Function(n) n.Contains("Style"))
    End Sub

    ''' <summary>
    ''' A Chair family document holding a nested Leg family instance that carries the shared "Finish
    ''' Code" (tagged with guid1) and the plain "Comments".
    ''' </summary>
    <Fact>
    Public Sub ParametersMapperGivesTheFamilyTheNestedFamiliesSharedParametersAndLinksThem()
        Dim doc = PluginSession.Open(family("Chair", {},
            ln("Family", "id=2", "name=Leg", "x.familycategory:e=-2100022") & ln("FamilySymbol", "id=3", "name=Leg", "cat=OST_Furniture", "host=2") &
            ln("FamilyInstance", "id=4", "name=Leg", "cat=OST_Furniture", "type=3", "loc=P 0 0 0 0", "p:Finish Code#" & guid1 & ":s=Oak", "p:Comments:s=none")))
        ' The shared parameter file names guid1 "Finish Code", the name the nested instance
        ' already uses.
        userSharedFile(doc, "Finish Code", guid1)
        Dim report = whenLog()
        run("ParametersMapper")
        ' FamilyManager.Parameter finds the host family's new parameter by name.
        Dim fp = doc.FamilyManager.Parameter("Finish Code")
        ' The new parameter copies the nested one's scope (instance) and stays shared.
        Assert.True(fp.IsInstance AndAlso fp.IsShared)
        ' The nested instance's parameter is associated with the new family parameter. Comparing
        ' ids shows it is linked to this parameter and not just to any parameter of the same name.
        Assert.Equal(fp.Id, doc.FamilyManager.GetAssociatedFamilyParameter(doc.GetElement(New ElementId(4)).LookupParameter("Finish Code")).Id)
        ' "Comments" is not a shared parameter, and no family parameter is made for it.
        Assert.Null(doc.FamilyManager.Parameter("Comments"))
        ' Exactly one log is shown. The nested instance is named as family:type, "Leg:Leg".
        Assert.Contains("Associated Instance parameter ""Finish Code"" to family instance ""Leg:Leg""", report.Single())
    End Sub

    ' ---- families ----

    <Fact>
    Public Sub CatalogFileWritesEachTypesChosenTypeParametersBesideTheFamilyAndOpensIt()
        ' The fake notepad is set up before the run, because the command opens the finished
        ' catalog in that program.
        Dim openedLog = opened()
        Dim doc = PluginSession.Open(family("Door", doorTypes))
        ' Adds every offered parameter, then accepts. The instance parameter Finish is still left
        ' out of the file below.
        PluginSession.WhenShown("ParsSelectOrderForm", Sub(f)
                                                          press(f, "cmdAddAll")
                                                          press(f, "cmdOK")
                                                      End Sub)
        ' Runs with run and not runStopsAt, so here the opening through notepad does not stop the
        ' command.
        run("catalogFile")
        ' Types by name; lengths in the document's units (millimetres); Finish is an instance parameter.
        Dim catalog = Path.ChangeExtension(doc.PathName, ".txt")
        ' The header names only Width, with its type and unit. Rows follow the type names' order,
        ' 0810 before 0915. Width is stored in feet: 2.5 × 304.8 = 762 and 3 × 304.8 = 914.4
        ' millimetres.
        Assert.Equal({",Width##LENGTH##MILLIMETERS", "0810,762", "0915,914.4"}, File.ReadAllLines(catalog))
        ' The notepad script runs as a separate process, so the log is polled for up to 50 × 100
        ' ms, five seconds, before the final check.
        For i = 1 To 50
            ' The log is shared by every test that opens files, so the check looks for this
            ' catalog's own path and not just for a log entry.
            If File.Exists(openedLog) AndAlso File.ReadAllText(openedLog).Contains(catalog) Then Exit For
            Thread.Sleep(100)
        Next
        Assert.Contains(catalog, File.ReadAllText(openedLog))
    End Sub

    ' ---- materials ----

    ' The sample model with two materials: Plaster on the walls' type, Brick on the east wall (6) itself.
    Private Shared Function withMaterials(picks As String, Optional lines As String = "") As String
        ' The picks string is stored as a document value, which the commands read for their picks.
        ' Each material has a Mark parameter and a Description, which the legends and importers
        ' read.
        Return sample({"x.picks:s=" & picks}, ln("Material", "id=40", "name=Plaster", "cat=OST_Materials", "p.ALL_MODEL_MARK@Mark:s=P1", "p:Description:s=Gypsum plaster") &
                                       ln("Material", "id=41", "name=Brick", "cat=OST_Materials", "p.ALL_MODEL_MARK@Mark:s=B2", "p:Description:s=Face brick") & lines).
            Replace("WallType" & vbTab & "id=4" & vbTab, "WallType" & vbTab & "id=4" & vbTab & "x.material:e=40" & vbTab).
            Replace("Wall" & vbTab & "id=6" & vbTab, "Wall" & vbTab & "id=6" & vbTab & "x.material:e=41" & vbTab)
    End Function

    ''' <summary>
    ''' Oak is named as the door type's "Door Material" parameter. Steel is named nowhere. The
    ''' replacement adds it to the door type line with id 11.
    ''' </summary>
    <Fact>
    Public Sub DelDupMaterialsListsOnlyTheMaterialsThatNothingUses()
        ' Oak is named by the doors' type (a family instance's geometry material), Steel by nothing.
        PluginSession.Open(sample({}, ln("Material", "id=50", "name=Oak", "cat=OST_Materials") & ln("Material", "id=51", "name=Steel", "cat=OST_Materials")).
            Replace("FamilySymbol" & vbTab & "id=11" & vbTab, "FamilySymbol" & vbTab & "id=11" & vbTab & "p:Door Material:e=50" & vbTab))
        ' The list is only read and then cancelled, so nothing is deleted, and the test checks
        ' only what is offered.
        Dim listed = whenGrid(button:="cmdCancel")
        ' Called directly, without run's success check, because the outcome of a cancelled list is
        ' not asserted.
        PluginSession.Run("ZentaDex.DelDupMaterials")
        ' Rows are matched by their first cell's text, the material's name.
        Assert.Contains(listed, Function(r) r.StartsWith("Steel"))
        Assert.DoesNotContain(listed, Function(r) r.StartsWith("Oak"))
    End Sub

    ''' <summary>
    ''' The picks are two points, separated by ";", each "x y z", one for each face picked in turn.
    ''' </summary>
    <Fact>
    Public Sub WallPaintIdentifyTellsTheMaterialOfEachPickedFace()
        ' The south wall's inner face, then the east wall's outer face.
        PluginSession.Open(withMaterials("10 0.328 5;40.328 10 5"))
        ' The material of each picked face is printed and found in the run's output.
        Dim out = run("wallPaintIdentify")
        ' Each line gives a tab, then the material's name and Mark joined by ",". Plaster comes
        ' from the wall type, Brick from the east wall's own material.
        Assert.Contains("[ZentaDex] Material is: " & vbTab & "Plaster,P1", out)
        Assert.Contains("[ZentaDex] Material is: " & vbTab & "Brick,B2", out)
    End Sub

    ''' <summary>
    ''' The first pick is the source face (the east wall, Brick), the second the target (the south
    ''' wall).
    ''' </summary>
    <Fact>
    Public Sub PickAndPaintPaintsEachTargetFaceWithTheSourceFacesMaterial()
        ' The east wall's face (Brick), then the south wall's face.
        Dim doc = PluginSession.Open(withMaterials("40.328 10 5;10 0.328 5"))
        run("pickAndPaint")
        Dim south = doc.GetElement(New ElementId(5))
        ' Passing Nothing as the face asks for the material painted on the element. Id 41 is
        ' Brick, the source face's material.
        Assert.Equal(41, doc.GetPaintedMaterial(south.Id, Nothing).IntegerValue)
    End Sub

    ''' <summary>
    ''' The picks are the face to tag, then the point where the tag is placed.
    ''' </summary>
    <Fact>
    Public Sub WallPaintTagsThePickedFaceWithItsMaterialsCodeWhereTheUserClicks()
        ' No annotation family yet: the plug-in's Gencode is loaded (Yes); the south wall's face, then the tag's point.
        Dim doc = PluginSession.Open(withMaterials("10 0.328 5;12 3 0"))
        PluginSession.WhenShown("wallPaintForm", Sub(f)
                                                    ' Mark is the material parameter whose value goes
                                                    ' into the annotation family's Code parameter.
                                                    PluginSession.Ctl(Of ComboBox)(f, "comboMatPar").Text = "Mark"
                                                    PluginSession.Ctl(Of ComboBox)(f, "ComboFamPar").Text = "Code"
                                                    ' rbOne tags a single face, so the collector below
                                                    ' expects exactly one annotation.
                                                    PluginSession.Ctl(Of RadioButton)(f, "rbOne").Checked = True
                                                    press(f, "cmdTag")
                                                End Sub)
        ' The second showing of the same form, after tagging, is closed, which ends the command.
        PluginSession.WhenShown("wallPaintForm", Sub(f) press(f, "cmdCancel"))
        run("wallPaint")
        Dim tag = New FilteredElementCollector(doc).OfClass(GetType(AnnotationSymbol)).Single()
        ' The face's material is Plaster, so Code takes its Mark, P1.
        Assert.Equal("P1", param(tag, "Code"))
        ' View 20 is the sample's active view (activeview=20), where the tag is placed.
        Assert.Equal(20, tag.OwnerViewId.IntegerValue)
        ' The tag stands at the second pick, (12, 3, 0).
        Assert.True(DirectCast(tag.Location, LocationPoint).Point.IsAlmostEqualTo(New XYZ(12, 3, 0)))
        ' Its straight leader ends on the face where it was picked.
        Assert.True(DirectCast(tag, AnnotationSymbol).GetLeaders().Single().End.IsAlmostEqualTo(New XYZ(10, 0.328, 5)))
    End Sub

    <Fact>
    Public Sub MatLegendWritesANoteListingTheCodedMaterialsByName()
        ' Adds a text note type to choose, and Glass, a material with no Mark. The pick "30 5 0"
        ' is where the note is placed.
        Dim doc = PluginSession.Open(withMaterials("30 5 0", ln("TextNoteType", "id=45", "name=2.5mm Arial", "cat=OST_TextNotes") &
                                                             ln("Material", "id=42", "name=Glass", "cat=OST_Materials")))
        PluginSession.WhenShown("MaterialsForm", Sub(f)
                                                    ' The text note type is chosen by typing its name
                                                    ' into the combo box.
                                                    PluginSession.Ctl(Of ComboBox)(f, "lbTextNotes").Text = "2.5mm Arial"
                                                    ' Only materials that have a code are listed, and no
                                                    ' header line is added.
                                                    PluginSession.Ctl(Of CheckBox)(f, "cbCodesOnly").Checked = True
                                                    PluginSession.Ctl(Of CheckBox)(f, "cbHeader").Checked = False
                                                    press(f, "OK")
                                                End Sub)
        ' Registered before the run so that the message about Glass is caught.
        Dim report = whenLog()
        run("MatLegend")
        Dim note = DirectCast(New FilteredElementCollector(doc).OfClass(GetType(TextNote)).Single(), TextNote)
        ' Carriage returns are removed so the note splits on LF alone. The lines follow the codes'
        ' order, B2 then P1, each formatted as "Parameter:value, …".
        Assert.Equal({"Mark:B2, Description:Face brick", "Mark:P1, Description:Gypsum plaster"}, note.Text.Replace(vbCr, "").Split(ControlChars.Lf))
        ' Glass has no Mark, so it is reported once and left out of the note.
        Assert.Equal("Glass has no code. Ignored.", report.Single().Trim())
        ' The note's origin is the picked point.
        Assert.True(note.Coord.IsAlmostEqualTo(New XYZ(30, 5, 0)))
    End Sub

    ' Update with no note picked (the pick cancelled): the dialog shows again, as it does for a style not found.
    <Fact>
    Public Sub MatLegendUpdateWithThePickCancelledShowsTheDialogAgain()
        ' This model has no note for Update to find.
        PluginSession.Open(withMaterials("30 5 0", ln("TextNoteType", "id=45", "name=2.5mm Arial", "cat=OST_TextNotes")))
        ' Counts how often the form shows. Two showings mean it was shown again after Update.
        Dim shown = 0
        PluginSession.WhenShown("MaterialsForm", Sub(f)
                                                    shown += 1
                                                    PluginSession.Ctl(Of ComboBox)(f, "lbTextNotes").Text = "2.5mm Arial"
                                                    ' The first showing chooses the text note type and
                                                    ' presses Update.
                                                    press(f, "cmdUpdate")
                                                End Sub)
        ' The second handler answers the re-shown form. Cancel ends the command.
        PluginSession.WhenShown("MaterialsForm", Sub(f)
                                                    shown += 1
                                                    press(f, "Cancel")
                                                End Sub)
        run("MatLegend")
        ' Exactly two showings: Update brought the form back once, and Cancel closed it for good.
        Assert.Equal(2, shown)
    End Sub

    ' ---- walls ----

    <Fact>
    Public Sub WallLegendWritesANoteListingTheMarkedWallTypes()
        ' The test is annotated here: types 46 and 47 are added, 47 without a mark. ln builds type
        ' 4's replacement with a trailing empty field, which leaves a trailing tab. TrimEnd takes
        ' off only the LF, so the tab stands in for the one after "id=4" that the Replace
        ' consumed.
        Dim doc = PluginSession.Open(withMaterials("30 5 0", ln("TextNoteType", "id=45", "name=2.5mm Arial", "cat=OST_TextNotes") &
            ln("WallType", "id=46", "name=Exterior - Brick", "cat=OST_Walls", "p:Type Mark:s=W2", "p:Description:s=Brick cavity wall") &
            ln("WallType", "id=47", "name=Partition", "cat=OST_Walls")).Replace("WallType" & vbTab & "id=4" & vbTab, ln("WallType", "id=4", "p:Type Mark:s=W1", "p:Description:s=Plastered block", "").TrimEnd(ControlChars.Lf)))
        ' The walls form uses the same controls as the materials form: note type, codes only, no
        ' header.
        PluginSession.WhenShown("Wallsform", Sub(f)
                                                PluginSession.Ctl(Of ComboBox)(f, "lbTextNotes").Text = "2.5mm Arial"
                                                PluginSession.Ctl(Of CheckBox)(f, "cbCodesOnly").Checked = True
                                                PluginSession.Ctl(Of CheckBox)(f, "cbHeader").Checked = False
                                                press(f, "OK")
                                            End Sub)
        ' Catches the message about Partition, the type with no mark.
        Dim report = whenLog()
        run("WallLegend")
        Dim note = DirectCast(New FilteredElementCollector(doc).OfClass(GetType(TextNote)).Single(), TextNote)
        ' The default parameter set shows Mark (which types lack) and Description; lines in text order.
        Assert.Equal({"Mark:, Description:Brick cavity wall", "Mark:, Description:Plastered block"}, note.Text.Replace(vbCr, "").Trim().Split(ControlChars.Lf))
        ' The unmarked Partition type is reported and left out. Both marked types are listed.
        Assert.Equal("Partition has no code. Ignored.", report.Single().Trim())
    End Sub

    ' ---- import and export of materials, wall types, fill patterns and object styles ----

    Private Shared Function tempFile(ext As String) As String
        ' A unique path in the temporary folder, with the extension given. With "" it is used as a
        ' new folder's name.
        Return Path.Combine(tmp, "zentadex-" & Guid.NewGuid().ToString("N") & ext)
    End Function

    ' The import/export dialog: the file is named, then the button pressed; the next showing is closed.
    Private Shared Sub whenImpExp(file As String, button As String, Optional fill As Action(Of Form) = Nothing)
        ' The file box is filled first, then the optional fill sets the check boxes, then the
        ' button is pressed.
        PluginSession.WhenShown("ImpExpMatWallLineForm", Sub(f)
                                                            PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = file
                                                            If fill IsNot Nothing Then fill(f)
                                                            press(f, button)
                                                        End Sub)
        ' The form shows again after the action. Closing that second showing ends the command.
        PluginSession.WhenShown("ImpExpMatWallLineForm", Sub(f) press(f, "cmdCancel"))
    End Sub

    ''' <summary>
    ''' The first model exports the object styles to an xlsx, and a second model imports that file.
    ''' </summary>
    <Fact>
    Public Sub ObjectStylesExportsTheCategoriesAndAddsTheMissingOnesToAnotherModel()
        ' Exported from a model with a subcategory of walls (red, weight 3) ...
        PluginSession.Open(sample({}, ln("Category", "id=900", "name=Hatch", "parent=OST_Walls", "x.color:c=255 0 0", "x.weight.Projection:i=3")))
        ' The xlsx is written by the first run and read by the second, so both must use the same
        ' path.
        Dim xlsx = tempFile(".xlsx")
        whenImpExp(xlsx, "cmdExport")
        ' The export ends when it tries to open the sheet in its default program, which this
        ' machine lacks.
        runStopsAt("objectStyles", "openFileInDefApp")
        ' ... and imported into one without it, adding what is missing and updating nothing else (Solid stays Solid).
        Dim doc = PluginSession.Open()
        whenImpExp(xlsx, "cmdAddUpd", Sub(f)
                                          PluginSession.Ctl(Of CheckBox)(f, "cbAdd").Checked = True
                                          PluginSession.Ctl(Of CheckBox)(f, "cbUpd").Checked = True
                                          ' Delete is off, so categories in the model but not in
                                          ' the sheet are kept.
                                          PluginSession.Ctl(Of CheckBox)(f, "cbDelete").Checked = False
                                      End Sub)
        Dim log = whenGrid()
        run("objectStyles")
        ' The log holds only the created subcategory. The existing categories, Solid among them,
        ' are left as they were.
        Assert.Equal({"Created|Walls|Hatch|"}, log)
        Dim hatch = doc.Settings.Categories.Item(BuiltInCategory.OST_Walls).SubCategories.Item("Hatch")
        ' The subcategory is created with the sheet's colour and projection weight.
        Assert.Equal(255, hatch.LineColor.Red)
        Assert.Equal(3, hatch.GetLineWeight(GraphicsStyleType.Projection))
    End Sub

    <Fact>
    Public Sub ObjectStylesDeletesTheSubcategoriesMarkedForDelete()
        ' The walls have two subcategories. The sheet marks only Hatch for deletion.
        Dim doc = PluginSession.Open(sample({}, ln("Category", "id=900", "name=Hatch", "parent=OST_Walls") & ln("Category", "id=901", "name=Trim", "parent=OST_Walls")))
        ' A file named in capitals whose last line has no line break.
        Dim csv = tempFile(".CSV")
        ' The header ends in Delete, and the single data row ends without a line break after its
        ' "1".
        File.WriteAllText(csv, "Category,Sub Category,Red,Green,Blue,Projection Weight,Cut Weight,Material,Line Pattern,Delete" & vbCrLf & "Walls,Hatch,0,0,0,1,1,,,1")
        ' Only Delete is ticked here. The other check boxes keep the form's own state.
        whenImpExp(csv, "cmdAddUpd", Sub(f) PluginSession.Ctl(Of CheckBox)(f, "cbDelete").Checked = True)
        Dim log = whenGrid()
        run("objectStyles")
        ' Exactly one log row begins with "Deleted", so Trim, which the sheet does not name, is
        ' not deleted.
        Assert.Single(log, Function(l) l.StartsWith("Deleted"))
        Assert.Contains("Deleted|Walls|Hatch||", log)
        ' Only Trim is left under Walls.
        Assert.Equal({"Trim"}, doc.Settings.Categories.Item(BuiltInCategory.OST_Walls).SubCategories.Cast(Of Category)().Select(Function(c) c.Name))
    End Sub

    ' A sheet with Delete before Line Pattern: the pattern (Solid, as set) is read from its own column; a blank projection
    ' weight is reported and the colour still updated.
    <Fact>
    Public Sub ObjectStylesReadsTheLinePatternAfterDeleteAndReportsABlankWeight()
        ' Hatch starts with a projection weight of 3, which the sheet's blank cell must leave
        ' alone.
        Dim doc = PluginSession.Open(sample({}, ln("Category", "id=900", "name=Hatch", "parent=OST_Walls", "x.weight.Projection:i=3")))
        Dim csv = tempFile(".csv")
        ' Delete sits before Line Pattern, so the columns are found by their header and not by
        ' position. The projection weight cell is empty.
        File.WriteAllText(csv, "Category,Sub Category,Red,Green,Blue,Projection Weight,Cut Weight,Material,Delete,Line Pattern" & vbCrLf & "Walls,Hatch,255,0,0,,1,,0,Solid")
        whenImpExp(csv, "cmdAddUpd", Sub(f) PluginSession.Ctl(Of CheckBox)(f, "cbUpd").Checked = True)
        Dim log = whenGrid()
        run("objectStyles")
        ' The log lists the category, the colour update as "(255,0,0)", and the failed weight. The
        ' colour is still set after the weight fails.
        Assert.Equal({"Category Walls|Hatch|||", "-- Color Updated|(255,0,0)||", "-- FAILED Setting Projection Weight to|||"}, log)
        Dim hatch = doc.Settings.Categories.Item(BuiltInCategory.OST_Walls).SubCategories.Item("Hatch")
        ' Red became 255 and the projection weight stayed 3.
        Assert.Equal({255, 3}, {CInt(hatch.LineColor.Red), hatch.GetLineWeight(GraphicsStyleType.Projection).Value})
    End Sub

    ''' <summary>
    ''' One sheet adds Oak, updates Plaster's mark and colour, and deletes Brick, with all three
    ''' boxes ticked.
    ''' </summary>
    <Fact>
    Public Sub MatImportExportAddsUpdatesAndDeletesTheMaterialsOfASheet()
        Dim doc = PluginSession.Open(withMaterials(""))
        ' Oak is new, Plaster takes a new mark and colour, Brick is deleted.
        Dim csv = tempFile(".csv")
        ' The Delete column's header carries an explanation in brackets. Its cells are still read
        ' as the row's delete flag.
        File.WriteAllLines(csv, {"Name,Mark,Delete (1 for delete),ColorRed,ColorGreen,ColorBlue", "Oak,T1,0,150,100,50", "Plaster,P9,0,250,250,240", "Brick,B2,1,0,0,0"})
        whenImpExp(csv, "cmdAddUpd", Sub(f)
                                         PluginSession.Ctl(Of CheckBox)(f, "cbAdd").Checked = True
                                         PluginSession.Ctl(Of CheckBox)(f, "cbUpd").Checked = True
                                         PluginSession.Ctl(Of CheckBox)(f, "cbDelete").Checked = True
                                     End Sub)
        Dim log = whenGrid()
        run("MatImportExport")
        ' Only the add and delete rows are compared. Update rows are checked through the model
        ' below.
        Assert.Equal({"-- Added|Oak", "-- Deleted|Brick"}, log.Where(Function(l) l.Contains("Added") OrElse l.Contains("Deleted")))
        Dim mats = New FilteredElementCollector(doc).OfClass(GetType(Material)).Cast(Of Material)().ToDictionary(Function(m) m.Name)
        ' The names are sorted, so the comparison does not depend on the collector's order.
        Assert.Equal({"Oak", "Plaster"}, mats.Keys.OrderBy(Function(n) n))
        Assert.Equal("T1", param(mats("Oak"), "Mark"))
        ' Oak's red channel is the sheet's 150.
        Assert.Equal(150, mats("Oak").Color.Red)
        Assert.Equal("P9", param(mats("Plaster"), "Mark"))
        ' Plaster takes the sheet's blue of 240.
        Assert.Equal(240, mats("Plaster").Color.Blue)
    End Sub

    ''' <summary>
    ''' Exports the materials and imports the same file back with Update and Delete ticked. Nothing
    ''' should change.
    ''' </summary>
    <Fact>
    Public Sub MatImportExportExportsTheMaterialsAndReimportsThemUnchanged()
        ' Brick gets a colour (200, 80, 40), so the exported colour columns hold values to check.
        Dim doc = PluginSession.Open(withMaterials("").Replace("name=Brick" & vbTab, "name=Brick" & vbTab & "x.color:c=200 80 40" & vbTab))
        ' A snapshot function: each material as name, Mark, Description and RGB joined by "|".
        ' Called before and after, it compares the whole state.
        Dim mats = Function() New FilteredElementCollector(doc).OfClass(GetType(Material)).Cast(Of Material)().
            Select(Function(m) String.Join("|", m.Name, param(m, "Mark"), param(m, "Description"), m.Color.Red, m.Color.Green, m.Color.Blue)).ToList()
        Dim before = mats()
        Dim xlsx = tempFile(".xlsx")
        whenImpExp(xlsx, "cmdExport")
        ' The export stops at opening the file, so the workbook is read directly.
        runStopsAt("MatImportExport", "openFileInDefApp")
        Using wb As New ClosedXML.Excel.XLWorkbook(xlsx)
            Dim sheet = wb.Worksheet(1)
            Dim head = sheet.Row(1).CellsUsed().Select(Function(c) c.GetString()).ToList()
            ' head is 0-based, so the ColorRed column's 1-based sheet column is red + 1. If
            ' ColorRed were the fifth header, red is 4 and columns 5 to 7 hold red, green and
            ' blue.
            Dim red = head.IndexOf("ColorRed")
            ' The three colour channels are followed by a Glow column.
            Assert.Equal({"ColorRed", "ColorGreen", "ColorBlue", "Glow"}, head.Skip(red).Take(4))
            ' Row 2, the first data row, is Brick, with its three channels as text.
            Assert.Equal({"Brick", "200", "80", "40"}, {sheet.Cell(2, 1).GetString()}.Concat(sheet.Row(2).Cells(red + 1, red + 3).Select(Function(c) c.GetString())))
        End Using
        whenImpExp(xlsx, "cmdAddUpd", Sub(f)
                                          PluginSession.Ctl(Of CheckBox)(f, "cbUpd").Checked = True
                                          ' Update and Delete are ticked and Add is not. Every
                                          ' material is in the sheet, so none should be deleted.
                                          PluginSession.Ctl(Of CheckBox)(f, "cbDelete").Checked = True
                                      End Sub)
        whenGrid()
        run("MatImportExport")
        ' The reimport leaves every material's name, Mark, Description and colour as before.
        Assert.Equal(before, mats())
    End Sub

    ''' <summary>
    ''' With Update off, the importer only reports the changes it would make.
    ''' </summary>
    <Fact>
    Public Sub MatImportExportWithoutUpdateOnlyReportsWhatWouldChange()
        Dim doc = PluginSession.Open(withMaterials(""))
        Dim csv = tempFile(".csv")
        File.WriteAllLines(csv, {"Name,Mark,Delete (1 for delete),ColorRed,ColorGreen,ColorBlue", "Oak,T1,0,150,100,50", "Plaster,P9,0,250,250,240", "Brick,B2,1,0,0,0"})
        whenImpExp(csv, "cmdAddUpd", Sub(f)
                                         PluginSession.Ctl(Of CheckBox)(f, "cbAdd").Checked = True
                                         PluginSession.Ctl(Of CheckBox)(f, "cbUpd").Checked = False
                                         ' Add and Delete are ticked but Update is not, and the
                                         ' assertions below show the model unchanged.
                                         PluginSession.Ctl(Of CheckBox)(f, "cbDelete").Checked = True
                                     End Sub)
        Dim log = whenGrid()
        run("MatImportExport")
        ' No material was added or deleted, although Add and Delete were ticked.
        Assert.Equal({"Brick", "Plaster"}, New FilteredElementCollector(doc).OfClass(GetType(Material)).Select(Function(m) m.Name).OrderBy(Function(n) n))
        ' Plaster (id 40) keeps its Mark P1 instead of the sheet's P9.
        Assert.Equal("P1", param(doc.GetElement(New ElementId(40)), "Mark"))
        Assert.Contains("-- Would be Added|Oak", log)
        Assert.Contains("-- Would be deleted|Brick", log)
        ' A material that differs only in a plain parameter is reported too.
        File.WriteAllLines(csv, {"Name,Mark", "Plaster,P9"})
        ' A sheet with only Name and Mark checks that a difference in a plain parameter alone is
        ' still reported.
        whenImpExp(csv, "cmdAddUpd", Sub(f) PluginSession.Ctl(Of CheckBox)(f, "cbUpd").Checked = False)
        log = whenGrid()
        run("MatImportExport")
        ' The report names the differing parameter, then the sheet's value.
        Assert.Contains("-- Mark Differs|P9", log)
    End Sub

    ' Each row's Delete cell stands for that row alone: Oak (2) is added though Brick above it was deleted, Pine (0) is
    ' not, as Add is not ticked.
    <Fact>
    Public Sub MatImportExportTakesEachRowsDeleteCellForThatRowAlone()
        Dim doc = PluginSession.Open(withMaterials(""))
        Dim csv = tempFile(".csv")
        ' Delete values of 1, 2 and 0, in that order. Brick with 1 is followed by rows that must
        ' not inherit its flag.
        File.WriteAllLines(csv, {"Name,Mark,Delete", "Brick,B2,1", "Oak,T1,2", "Pine,X1,0"})
        whenImpExp(csv, "cmdAddUpd", Sub(f)
                                         PluginSession.Ctl(Of CheckBox)(f, "cbAdd").Checked = False
                                         PluginSession.Ctl(Of CheckBox)(f, "cbUpd").Checked = True
                                         ' Only Update is ticked, so the outcome below comes from
                                         ' each row's own Delete cell and from Update.
                                         PluginSession.Ctl(Of CheckBox)(f, "cbDelete").Checked = False
                                     End Sub)
        whenGrid()
        run("MatImportExport")
        ' Brick is gone, Oak is present, Pine is absent and Plaster is untouched.
        Assert.Equal({"Oak", "Plaster"}, New FilteredElementCollector(doc).OfClass(GetType(Material)).Select(Function(m) m.Name).OrderBy(Function(n) n))
    End Sub

    ' A colour column without red, green or blue next to it changes nothing, and the columns after it are still read.
    <Fact>
    Public Sub MatImportExportReadsTheColumnsAfterAColourColumnWithoutChannels()
        Dim doc = PluginSession.Open(withMaterials(""))
        Dim csv = tempFile(".csv")
        ' The Color column has no channel columns beside it and empty cells. Mark comes after it.
        File.WriteAllLines(csv, {"Name,Color,Mark", "Plaster,,P9", "Oak,,T1"})
        whenImpExp(csv, "cmdAddUpd", Sub(f)
                                         PluginSession.Ctl(Of CheckBox)(f, "cbUpd").Checked = True
                                         PluginSession.Ctl(Of CheckBox)(f, "cbAdd").Checked = True
                                     End Sub)
        Dim log = whenGrid()
        run("MatImportExport")
        ' Plaster's Mark is read from the column after Color, so Color did not shift the columns.
        Assert.Equal("P9", param(doc.GetElement(New ElementId(40)), "Mark"))
        ' Rows that change only plain parameters are logged.
        Assert.Equal({"-- Updated Mark|P9", "-- Added|Oak", "-- Updated Mark|T1"}, log.Where(Function(l) l.StartsWith("--")))
    End Sub

    ''' <summary>
    ''' Type 4's layers are replaced with plaster on the outside and a brick core, its shell set to
    ''' 1. Type 50 is a curtain type, and type 51, "Old", has layers. The empty last field of ln
    ''' leaves the tab that the Replace consumed, as in the walls legend test.
    ''' </summary>
    <Fact>
    Public Sub WallImportSetsTheLayersOfTheWallTypesOfASheet()
        ' The wall type has a finish of plaster and a core of brick; the sheet makes both thicker and the finish brick.
        Dim doc = PluginSession.Open(withMaterials("", ln("WallType", "id=50", "name=Storefront", "cat=OST_Walls", "x.kind:i=2") & ln("WallType", "id=51", "name=Old", "cat=OST_Walls", "x.layers:s=1 0.6 41 1")).Replace("WallType" & vbTab & "id=4" & vbTab,
            ln("WallType", "id=4", "x.layers:s=4 0.05 40 1;1 0.6 41 1", "x.shell.Exterior:i=1", "").TrimEnd(ControlChars.Lf)))
        Dim csv = tempFile(".csv")
        ' Builds one layer's six headers, each prefixed with "Layer" and its number. For n = 1
        ' this gives "Layer1Material Name,Layer1Function,…,Layer1Wraps".
        Dim layer = Function(n As Integer) String.Join(",", {"Material Name", "Function", "Thickness", "Material Code(RO)", "IsCore", "Wraps"}.Select(Function(h) "Layer" & n & h))
        ' The row sets layer 1 to Brick, Finish1, 20 mm, not core, wrapping, and layer 2 to Brick,
        ' Structure, 200 mm, core, wrapping. The Material Code cells are left empty.
        File.WriteAllLines(csv, {"Name,Delete," & layer(1) & "," & layer(2), "Generic - 200mm,0,Brick,Finish1,20,,False,True,Brick,Structure,200,,True,True"})
        whenImpExp(csv, "cmdAddUpd", Sub(f)
                                         PluginSession.Ctl(Of CheckBox)(f, "cbAdd").Checked = False
                                         ' Update is left as the form has it. The layer changes
                                         ' below show that updating took place.
                                         PluginSession.Ctl(Of CheckBox)(f, "cbDelete").Checked = False
                                     End Sub)
        Dim log = whenGrid()
        run("WallImport")
        Assert.Contains("-- Layer 1 Material updated|Brick|", log)
        ' The layers are read back in the compound structure's own order.
        Dim layers = DirectCast(doc.GetElement(New ElementId(4)), WallType).GetCompoundStructure().GetLayers()
        ' Both layers now use material 41, Brick. The first layer changed from Plaster.
        Assert.Equal({41, 41}, layers.Select(Function(l) l.MaterialId.IntegerValue))
        ' Widths are held in feet, so they are converted to millimetres and rounded to six places
        ' before comparing with 20 and 200.
        Assert.Equal({20.0, 200.0}, layers.Select(Function(l) Math.Round(UnitUtils.ConvertFromInternalUnits(l.Width, UnitTypeId.Millimeters), 6)))
        ' Layers run from the exterior: the finish stays the exterior shell.
        Assert.DoesNotContain(log, Function(l) l.Contains("Core boundary changed"))
        ' Index 1 is the first core layer, so layer 0, the finish, is still outside the core.
        Assert.Equal(1, DirectCast(doc.GetElement(New ElementId(4)), WallType).GetCompoundStructure().GetFirstCoreLayerIndex())
        ' Added: a curtain type (no layers) from the model's curtain type; a stacked one, of which the model has none, is reported;
        ' Old is deleted, not made again.
        File.WriteAllLines(csv, {"Name,Kind,Delete", "Glazing,Curtain,0", "Tall,Stacked,0", "Old,Basic,1"})
        ' The second sheet has a Kind column. Add and Delete are both ticked.
        whenImpExp(csv, "cmdAddUpd", Sub(f)
                                         PluginSession.Ctl(Of CheckBox)(f, "cbAdd").Checked = True
                                         PluginSession.Ctl(Of CheckBox)(f, "cbDelete").Checked = True
                                     End Sub)
        log = whenGrid()
        run("WallImport")
        ' Glazing is added as a curtain type. Old is deleted. Tall, a stacked type, is not
        ' created. Type names are paired with their kind and sorted, so the order does not matter.
        Assert.Equal({"Generic - 200mm|Basic", "Glazing|Curtain", "Storefront|Curtain"}, New FilteredElementCollector(doc).OfClass(GetType(WallType)).Cast(Of WallType)().Select(Function(t) t.Name & "|" & t.Kind.ToString()).OrderBy(Function(n) n))
        ' The stacked row is reported as failed, because there is no stacked type to copy.
        Assert.Contains(log, Function(l) l.StartsWith("-- Unable to create"))
        ' The deleted type is logged with the sheet's "Wall Type" prefix.
        Assert.Contains("Wall Type Old|-- Deleted|", log)
        ' A wraps cell that is neither True nor False: the failure is logged, the transaction stopped, the progress closed.
        File.WriteAllLines(csv, {"Name,Delete," & layer(1), "Generic - 200mm,0,Brick,Finish1,20,,False,Maybe"})
        ' No fill: the check boxes keep whatever the form shows.
        whenImpExp(csv, "cmdAddUpd")
        log = whenGrid()
        run("WallImport")
        ' The invalid Wraps value ends the import with a logged failure and no exception.
        Assert.Contains(log, Function(l) l.StartsWith("-- Import FAILED"))
        Dim left As Boolean() = Nothing
        ' Both checks run on the UI thread. IsModifiable is False once no transaction is open, and
        ' the search over open forms shows whether a progress form was left behind.
        PluginSession.OnUi(Sub() left = {doc.IsModifiable, Application.OpenForms.Cast(Of Form)().Any(Function(f) f.GetType().Name = "ProgressForm")})
        ' The failure left neither a transaction open nor the progress form on screen.
        Assert.Equal({False, False}, left)
    End Sub

    ' All three kinds asked for in a model with basic and stacked wall types, no curtain type: a block for each kind it has.
    <Fact>
    Public Sub WallImportExportsABlockForEachKindTheModelHas()
        ' Type 50 is a stacked type. The sample's own basic type is there too. There is no curtain
        ' type.
        PluginSession.Open(sample({}, ln("WallType", "id=50", "name=Tall", "cat=OST_Walls", "x.kind:i=3")))
        Dim xlsx = tempFile(".xlsx")
        whenImpExp(xlsx, "cmdExport", Sub(f)
                                          ' All three kind boxes are ticked, curtain included,
                                          ' although the model has no curtain type.
                                          For Each cb In {"cbBasic", "cbCwall", "cbStack"}
                                              PluginSession.Ctl(Of CheckBox)(f, cb).Checked = True
                                          Next
                                      End Sub)
        ' Like the other exports, the run stops where the sheet would be opened.
        runStopsAt("WallImport", "openFileInDefApp")
        Using wb As New ClosedXML.Excel.XLWorkbook(xlsx)
            Dim sheet = wb.Worksheet(1)
            ' Each kind's block starts with its own "Name|Kind" header row. There is no curtain
            ' block, so four rows are used in all.
            Assert.Equal({"Name|Kind", "Generic - 200mm|Basic", "Name|Kind", "Tall|Stacked"}, sheet.RowsUsed().Select(Function(r) r.Cell(1).GetString() & "|" & r.Cell(2).GetString()))
        End Using
    End Sub

    <Fact>
    Public Sub FillPatternsImportAddsAndDeletesTheFillPatternsOfASheet()
        ' The model has a drafting pattern "Old Hatch" with one grid.
        Dim doc = PluginSession.Open(sample({}, ln("FillPatternElement", "id=50", "name=Old Hatch", "x.target:i=0", "x.grids:s=0 0.01")))
        Dim csv = tempFile(".csv")
        ' The two empty headers keep the columns after Target in place. Angle and spacing come in
        ' pairs per grid, and empty pairs mean no grid.
        File.WriteAllLines(csv, {"Name,Delete,Rename,Target,,,HostOrientation,Angle1,Spacing1,Angle2,Spacing2",
                                 "Diagonal 3mm,0,,Drafting,,,ToView,45,3,,", "Old Hatch,1,,Drafting,,,ToView,0,3,,"})
        whenImpExp(csv, "cmdAddUpd", Sub(f)
                                         PluginSession.Ctl(Of CheckBox)(f, "cbAdd").Checked = True
                                         PluginSession.Ctl(Of CheckBox)(f, "cbDelete").Checked = True
                                     End Sub)
        Dim log = whenGrid()
        run("FillPatternsImport")
        ' Exactly one pattern is added and one deleted.
        Assert.Equal({"-- Added|Diagonal 3mm", "-- Deleted|Old Hatch"}, log.Where(Function(l) l.StartsWith("--")))
        ' Single fails if anything other than the new pattern is left.
        Dim fill = DirectCast(New FilteredElementCollector(doc).OfClass(GetType(FillPatternElement)).Single(), FillPatternElement)
        Assert.Equal("Diagonal 3mm", fill.Name)
        Dim grid = fill.GetFillPattern().GetFillGrids().Single()
        ' 45 degrees is stored in radians, π / 4.
        Assert.Equal(Math.PI / 4, grid.Angle, 6)
        ' A spacing of 3 mm is stored in feet: 3 / 304.8.
        Assert.Equal(3 / 304.8, grid.Offset, 6)
    End Sub

    ' With Update ticked, a pattern whose row names another target is changed to it in the model.
    <Fact>
    Public Sub FillPatternsImportChangesThePatternsTarget()
        ' The same drafting pattern as in the add-and-delete test.
        Dim doc = PluginSession.Open(sample({}, ln("FillPatternElement", "id=50", "name=Old Hatch", "x.target:i=0", "x.grids:s=0 0.01")))
        Dim csv = tempFile(".csv")
        ' The row keeps the pattern's name and sets its target to Model. 3.048 mm is 0.01 ft.
        File.WriteAllLines(csv, {"Name,Delete,Rename,Target,,,HostOrientation,Angle1,Spacing1,Angle2,Spacing2", "Old Hatch,0,,Model,,,ToView,0,3.048,,"})
        whenImpExp(csv, "cmdAddUpd", Sub(f) PluginSession.Ctl(Of CheckBox)(f, "cbUpd").Checked = True)
        Dim log = whenGrid()
        run("FillPatternsImport")
        ' The log gives the new target.
        Assert.Contains("-- Target Changed|Model", log)
        ' The pattern element keeps its id, 50, so its target was changed in place.
        Assert.Equal(FillPatternTarget.Model, DirectCast(doc.GetElement(New ElementId(50)), FillPatternElement).GetFillPattern().Target)
    End Sub


    ''' <summary>
    ''' The project's name for guid1 differs from the file's, and the room holds a value under the
    ''' old name.
    ''' </summary>
    <Fact>
    Public Sub RenameSharedParSyncsAProjectParameterToItsNameInTheSharedParameterFile()
        ' The project knows the shared parameter guid1 as "Fin Code"; the user's file names it "Finish Code".
        Dim doc = PluginSession.Open(sample({"x.bind|:Fin Code:s=instance", "x.bindcats|:Fin Code:E=-2000160", "x.guid|:Fin Code:s=" & guid1},
                                           ln("SharedParameterElement", "id=30", "name=Fin Code", "x.guid:s=" & guid1)).
                                     Replace("p.ROOM_NAME@Name:s=Office", "p.ROOM_NAME@Name:s=Office" & vbTab & "p:Fin Code#" & guid1 & ":s=F2"))
        ' The file names the same GUID "Finish Code", and the command resolves the project
        ' parameter by that GUID.
        userSharedFile(doc, "Finish Code", guid1)
        Dim log = whenGrid()
        run("renameSharedPar")
        ' Unlicensed, the trial's mark is added to the new name; the value stays with the room.
        Assert.Contains("Old Name:Fin Code|Resolved To:Finish Code", log)
        ' Only one name containing "Fin" is left, the renamed one with the trial suffix, so the
        ' old binding is gone.
        Assert.Equal({"Finish Code-ZentaDex"}, boundNames(doc).Where(Function(n) n.Contains("Fin")))
        ' The office keeps F2 under the new name.
        Assert.Equal("F2", param(doc.GetElement(New ElementId(14)), "Finish Code-ZentaDex"))
    End Sub

    ' The room schedule also shows another shared parameter, Cost Code, whose name is the same in the file: it stays as it was.
    <Fact>
    Public Sub RenameSharedParLeavesTheScheduleFieldsOfOtherSharedParameters()
        ' A second GUID for a shared parameter that the file does not list.
        Const guid2 = "1b2c3d4e-0000-4000-8000-000000000002"
        ' The schedule's field list is extended with field 2 for Cost Code (element 31), and the
        ' room gets values for both parameters. The replaced text holds literal tabs between the
        ' fields.
        Dim doc = PluginSession.Open(sample({"x.bind|:Fin Code:s=instance", "x.bindcats|:Fin Code:E=-2000160", "x.guid|:Fin Code:s=" & guid1,
                                             "x.bind|:Cost Code:s=instance", "x.bindcats|:Cost Code:E=-2000160", "x.guid|:Cost Code:s=" & guid2},
                                           ln("SharedParameterElement", "id=30", "name=Fin Code", "x.guid:s=" & guid1) & ln("SharedParameterElement", "id=31", "name=Cost Code", "x.guid:s=" & guid2)).
                                     Replace("x.fields:s=0 1	x.nextfield:i=2", "x.fields:s=0 1 2	x.nextfield:i=3	x.field.2.param:s=31	x.field.2.type:i=0	x.field.2.heading:s=Cost Code").
                                     Replace("p.ROOM_NAME@Name:s=Office", "p.ROOM_NAME@Name:s=Office" & vbTab & "p:Fin Code#" & guid1 & ":s=F2" & vbTab & "p:Cost Code#" & guid2 & ":s=C1"))
        ' The file knows only guid1, so only Fin Code has a name to sync.
        userSharedFile(doc, "Finish Code", guid1)
        whenGrid()
        run("renameSharedPar")
        ' Schedule 22 is the sample's room schedule. Its definition lists the fields in order.
        Dim sched = DirectCast(doc.GetElement(New ElementId(22)), ViewSchedule).Definition
        ' Number, Name and Cost Code remain, with Cost Code's heading unchanged and in its place.
        Assert.Equal({"Number", "Name", "Cost Code"}, Enumerable.Range(0, sched.GetFieldCount()).Select(Function(i) sched.GetField(i).ColumnHeading))
    End Sub

    <Fact>
    Public Sub ParameterRenamerListsTheProjectParametersAndDeletesTheOneChosen()
        ' Two unshared project parameters, both bound to the same category.
        Dim doc = PluginSession.Open(sample({"x.bind|:Fire Rating:s=instance", "x.bindcats|:Fire Rating:E=-2000160", "x.bind|:Finish Floor:s=instance", "x.bindcats|:Finish Floor:E=-2000160"}))
        Dim listed As New List(Of String)
        PluginSession.WhenShown("paramManagerForm", Sub(f)
                                                       ' Only project parameters are listed, not family
                                                       ' ones.
                                                       PluginSession.Ctl(Of CheckBox)(f, "cbProjPar").Checked = True
                                                       PluginSession.Ctl(Of CheckBox)(f, "cbFamPar").Checked = False
                                                       ' Find fills the grid. The form shows again with the
                                                       ' list.
                                                       press(f, "cmdFind")
                                                   End Sub)
        ' The second showing reads the list and deletes Fire Rating, chosen by the name in its
        ' second cell.
        PluginSession.WhenShown("paramManagerForm", Sub(f)
                                                       listed.AddRange(rows(f, "dgview"))
                                                       Dim grid = PluginSession.Ctl(Of DataGridView)(f, "dgview")
                                                       grid.ClearSelection()
                                                       grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(1).Value) = "Fire Rating").Selected = True
                                                       press(f, "cmdDelete")
                                                   End Sub)
        ' Catches the log of the deletion. The next showing of the manager is then closed.
        Dim log = whenGrid()
        PluginSession.WhenShown("paramManagerForm", Sub(f) press(f, "cmdClose"))
        run("parameterRenamer")
        ' The row's cells in order, with empty cells for values not set. "Rooms" is the category
        ' it is bound to.
        Assert.Contains("Project|Fire Rating|Not Shared|False|True|True|Text|False||Rooms||||||", listed)
        Assert.Contains("Parameter deleted|Fire Rating|", log)
        ' Names ending in "ZentaDex" are left out, so only the test's own parameters are compared.
        Assert.Equal({"Finish Floor"}, boundNames(doc).Where(Function(n) Not n.EndsWith("ZentaDex")))
    End Sub

    ' A library folder holding a door family file Single-Flush.rfa (as the sample's door family, with one more type).
    Private Shared Function doorLibrary() As String
        ' A unique folder, so each test has its own library.
        Dim library = Path.Combine(tmp, "zentadex-lib-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(library, "Doors"))
        ' The family file is a family document in the model text format, with the types 0915 x
        ' 2134mm and 0813 x 2134mm, and a Family line that marks it as its document's own family.
        File.WriteAllText(Path.Combine(library, "Doors", "Single-Flush.rfa"), family("Single-Flush", {"x.fp.ids:E=50", "x.fp.50.name:s=Width", "x.fp.50.storage:i=2",
            "x.fp.50.spec:s=autodesk.spec.aec:length-2.0.0", "x.fp.50.inst:b=0", "x.ft.ids:E=60 61", "x.ft.60.name:s=0915 x 2134mm", "x.ft.60.v50:d=3",
            "x.ft.61.name:s=0813 x 2134mm", "x.ft.61.v50:d=2.667"}, ln("Family", "id=2", "name=Single-Flush", "x.ownerfamily:b=1", "x.familycategory:e=-2000023")))
        ' The folder's path, to be typed into the forms.
        Return library
    End Function

    <Fact>
    Public Sub ReloadFamiliesReloadsTheProjectsFamiliesFromTheLibrary()
        ' A fresh library for this test alone.
        Dim library = doorLibrary()
        Dim doc = PluginSession.Open(sample({}))
        PluginSession.WhenShown("reloadFamiliesForm", Sub(f)
                                                         PluginSession.Ctl(Of TextBox)(f, "tbDir").Text = library
                                                         ' Overwrite and existing only are both ticked, so
                                                         ' only the project's own families are reloaded.
                                                         PluginSession.Ctl(Of CheckBox)(f, "cbOverwrite").Checked = True
                                                         PluginSession.Ctl(Of CheckBox)(f, "cbExistingOnly").Checked = True
                                                         press(f, "cmdReloadLib")
                                                     End Sub)
        ' Catches the log of the first reload.
        Dim log = whenGrid()
        ' Then from a library folder that is not there: nothing to reload.
        PluginSession.WhenShown("reloadFamiliesForm", Sub(f)
                                                         ' The second showing names a folder that does not
                                                         ' exist.
                                                         PluginSession.Ctl(Of TextBox)(f, "tbDir").Text = library & "-moved"
                                                         press(f, "cmdReloadLib")
                                                     End Sub)
        ' Catches the log of the second, empty reload.
        Dim missing = whenGrid()
        PluginSession.WhenShown("reloadFamiliesForm", Sub(f) press(f, "cmdCancel"))
        run("reloadFamiliesClass")
        ' One row: the file's path, the family's name, and "Reloaded".
        Assert.Equal(Path.Combine(library, "Doors", "Single-Flush.rfa") & "|Single-Flush|Reloaded", log.Single())
        ' With no folder, a single row reports that nothing was found.
        Assert.Equal("No families found to reload||", missing.Single())
        Dim types = New FilteredElementCollector(doc).OfClass(GetType(FamilySymbol)).Cast(Of FamilySymbol)().Where(Function(t) t.Family.Name = "Single-Flush")
        ' The reloaded family now has both library types. 0813 was new to the project.
        Assert.Equal({"0813 x 2134mm", "0915 x 2134mm"}, types.Select(Function(t) t.Name).OrderBy(Function(n) n))
        Dim door = DirectCast(doc.GetElement(New ElementId(12)), FamilyInstance)
        ' The placed door (element 12) keeps its type after the reload.
        Assert.Equal("Single-Flush:0915 x 2134mm", door.Symbol.Family.Name & ":" & door.Symbol.Name)
    End Sub

    ' A control row swaps Single-Flush for a family that lacks the placed door's type: the door stays on the old family.
    <Fact>
    Public Sub ReloadFamiliesSwapKeepsTheOldFamilyForADoorWithNoMatchingType()
        ' Shares the library with the plain reload test, plus a Door-New file.
        Dim library = doorLibrary()
        ' Door-New has only 0813 x 2134mm, not the 0915 type that the placed door uses.
        File.WriteAllText(Path.Combine(library, "Doors", "Door-New.rfa"), family("Door-New", {"x.ft.ids:E=60", "x.ft.60.name:s=0813 x 2134mm"},
            ln("Family", "id=2", "name=Door-New", "x.ownerfamily:b=1", "x.familycategory:e=-2000023")))
        Dim control = tempFile(".xlsx")
        Using wb As New ClosedXML.Excel.XLWorkbook()
            ' InsertData puts one row: Single-Flush in A1 and Door-New in B1. This control row
            ' asks for Single-Flush to be swapped for Door-New.
            wb.AddWorksheet("Sheet1").Cell(1, 1).InsertData({New String() {"Single-Flush", "Door-New"}})
            wb.SaveAs(control)
        End Using
        Dim doc = PluginSession.Open(sample({}))
        PluginSession.WhenShown("reloadFamiliesForm", Sub(f)
                                                         PluginSession.Ctl(Of TextBox)(f, "tbDir").Text = library
                                                         PluginSession.Ctl(Of TextBox)(f, "tbControlFile").Text = control
                                                         ' cmdReloadExcel uses the control file and not the
                                                         ' plain library reload.
                                                         press(f, "cmdReloadExcel")
                                                     End Sub)
        Dim log = whenGrid()
        PluginSession.WhenShown("reloadFamiliesForm", Sub(f) press(f, "cmdCancel"))
        run("reloadFamiliesClass")
        ' The swap itself is logged with the new file's path.
        Assert.Contains(Path.Combine(library, "Doors", "Door-New.rfa") & "|Single-Flush|Swapped", log)
        Dim door = DirectCast(doc.GetElement(New ElementId(12)), FamilyInstance)
        ' The door keeps Single-Flush, because Door-New has no type of the same name.
        Assert.Equal("Single-Flush:0915 x 2134mm", door.Symbol.Family.Name & ":" & door.Symbol.Name)
    End Sub

    <Fact>
    Public Sub FamilyReloaderSavesTheChosenFamiliesToAFolder()
        Dim doc = PluginSession.Open(sample({}))
        ' A fresh, existing folder to save into.
        Dim folder = Path.Combine(tmp, "zentadex-save-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        PluginSession.WhenShown("FamilyReloaderForm", Sub(f)
                                                         PluginSession.Ctl(Of TextBox)(f, "tbDirSave").Text = folder
                                                         ' Category folders are ticked, so each family is
                                                         ' saved under a folder named after its category.
                                                         PluginSession.Ctl(Of CheckBox)(f, "cbCatFolders").Checked = True
                                                         press(f, "cmdSave")
                                                     End Sub)
        ' The first grid lists the families to choose from. Single-Flush is picked by its name.
        Dim choice = whenGrid("Single-Flush")
        ' The second grid is the log of saved files.
        Dim log = whenGrid()
        PluginSession.WhenShown("FamilyReloaderForm", Sub(f) press(f, "cmdCancel"))
        run("FamilyReloader")
        ' The choice grid lists id, name and category. Only the row with Single-Flush was picked.
        Assert.Equal({"76|A1 metric|Title Blocks", "10|Single-Flush|Doors"}, choice)
        ' In a folder of its category, as a family file with its type.
        Dim saved = Path.Combine(folder, "Doors", "Single-Flush.rfa")
        ' The saved path in the log uses "\" separators, as the plug-in builds its paths. The last
        ' cell is "FileDoesNotExist" because the folder was empty.
        Assert.Equal("Saved|" & folder & "\Doors\Single-Flush.rfa|FileDoesNotExist", log.Single())
        ' The saved file is read as text through Path.Combine.
        Dim text = File.ReadAllText(saved)
        ' The file is a family document with its type, as the assertion on "0915 x 2134mm" shows.
        Assert.Contains("family=1", text)
        Assert.Contains("0915 x 2134mm", text)
    End Sub

    ' The office's boundary at its walls' finish faces (as the host gives it for finishes); its east wall is brick.
    Private Shared Function finishes(lines As String) As String
        ' Each segment of the office's boundary is moved in by 0.328 from the wall lines at 0 and
        ' 20, so it runs along the finish faces, for example 0.328 to 19.672 along y = 0.328. The
        ' @ after each segment names its wall. Wall 9, on the x = 20 side, becomes brick.
        Return withMaterials("", lines).
            Replace("x.boundary:s=Line 0 0 0 20 0 0@5;Line 20 0 0 20 20 0@9;Line 20 20 0 0 20 0@7;Line 0 20 0 0 0 0@8",
                    "x.boundary:s=Line 0.328 0.328 0 19.672 0.328 0@5;Line 19.672 0.328 0 19.672 19.672 0@9;Line 19.672 19.672 0 0.328 19.672 0@7;Line 0.328 19.672 0 0.328 0.328 0@8").
            Replace("Wall" & vbTab & "id=9" & vbTab, "Wall" & vbTab & "id=9" & vbTab & "x.material:e=41" & vbTab)
    End Function

    ' Runs Assign Room Finishes on the picked office alone in the given mode, writing Marks or else Descriptions.
    Private Shared Function finishOffice(model As String, mode As String, mark As Boolean) As Element
        ' The model is opened here, so each test chooses its model through its argument.
        Dim doc = PluginSession.Open(model)
        PluginSession.WhenShown("WallFinishesForm", Sub(f)
                                                       ' mode is a radio button's name, for example "rbSeq"
                                                       ' or "rbNorth".
                                                       PluginSession.Ctl(Of RadioButton)(f, mode).Checked = True
                                                       PluginSession.Ctl(Of CheckBox)(f, "cbMark").Checked = mark
                                                       ' Exactly one of Mark and Description is written,
                                                       ' and mark chooses which.
                                                       PluginSession.Ctl(Of CheckBox)(f, "cbDesc").Checked = Not mark
                                                       ' The minimum length is set to 0 so the length box
                                                       ' does not depend on what the form shows.
                                                       PluginSession.Ctl(Of TextBox)(f, "tbMinLength").Text = "0"
                                                       ' cmdRoom works on a picked room. The second showing
                                                       ' of the form is then closed.
                                                       press(f, "cmdRoom")
                                                   End Sub)
        PluginSession.WhenShown("WallFinishesForm", Sub(f) press(f, "cmdCancel"))
        run("wallFinishes")
        ' Element 14 is the office. Its parameters are read afterwards.
        Return doc.GetElement(New ElementId(14))
    End Function

    <Fact>
    Public Sub WallFinishesWritesThePickedRoomsWallFinishesInSequence()
        ' A 3D view family type is added, and Marks are written in sequence.
        Dim room = finishOffice(finishes(ln("ViewFamilyType", "id=18", "name=3D View", "x.viewfamily:s=ThreeDimensional")), "rbSeq", True)
        ' From the north wall round: plaster, the brick east wall, plaster, plaster; the other slots emptied.
        Assert.Equal({"P1", "B2", "P1", "P1", ""}, Enumerable.Range(1, 5).Select(Function(i) If(param(room, "WallFinish" & i & "_ZentaDex"), "")))
    End Sub

    <Fact>
    Public Sub WallFinishesKeepsTheOrderWhenTheNorthWallIsTheBoundarysSecondSegment()
        ' The office's boundary begun at its east wall; the same order from the north wall round.
        Dim south = "Line 0.328 0.328 0 19.672 0.328 0@5"
        ' The south segment is taken from the front of the boundary (the "s=" before it is kept)
        ' and put after the last segment, @8. The list then starts with the east wall, @9, the
        ' north wall being its second segment.
        Dim model = finishes(ln("ViewFamilyType", "id=18", "name=3D View", "x.viewfamily:s=ThreeDimensional")).Replace("s=" & south & ";", "s=").Replace("0.328 0.328 0@8", "0.328 0.328 0@8;" & south)
        ' The same mode and output as the plain sequence test, so only the boundary's starting
        ' segment differs.
        Dim room = finishOffice(model, "rbSeq", True)
        ' The same sequence as before: the order follows the walls and not where the boundary list
        ' starts.
        Assert.Equal({"P1", "B2", "P1", "P1", ""}, Enumerable.Range(1, 5).Select(Function(i) If(param(room, "WallFinish" & i & "_ZentaDex"), "")))
    End Sub

    <Fact>
    Public Sub WallFinishesWritesThePickedRoomsWallFinishesByCompassSide()
        ' Compass mode with Descriptions.
        Dim room = finishOffice(finishes(""), "rbNorth", False)
        ' The office's west wall (its boundary running towards -Y) is West; no wall is left for the numbered slots.
        Assert.Equal({"Gypsum plaster", "Face brick", "Gypsum plaster", "Gypsum plaster", ""},
                     {"_North", "_East", "_South", "_West", "1"}.Select(Function(s) If(param(room, "WallFinish" & s & "_ZentaDex"), "")))
    End Sub

    ' ---- schedules ----

    <Theory, InlineData("tbPlanNamingTemplate"), InlineData("tbElevNamingTemplate")>
    Public Sub ARCWScheduleRenumbersCurtainWallsWhoseViewNamesWouldClash(template As String)
        ' Two curtain walls share the mark CW1, a third has none: the plan or the elevation views named by it, the others by id.
        Dim doc = PluginSession.Open(sample({}, ln("WallType", "id=60", "name=Storefront", "cat=OST_Walls", "x.kind:i=2") &
            ln("Wall", "id=61", "name=Storefront", "cat=OST_Walls", "type=60", "level=2", "loc=C Line 0 -5 0 10 -5 0", "p.ALL_MODEL_MARK@Mark:s=CW1") &
            ln("Wall", "id=62", "name=Storefront", "cat=OST_Walls", "type=60", "level=2", "loc=C Line 12 -5 0 22 -5 0", "p.ALL_MODEL_MARK@Mark:s=CW1") &
            ln("Wall", "id=63", "name=Storefront", "cat=OST_Walls", "type=60", "level=2", "loc=C Line 24 -5 0 34 -5 0")))
        ' The form is filled the same way for both theory cases, except for the template under
        ' test.
        PluginSession.WhenShown("ARCWScheduleForm", Sub(f)
                                                       PluginSession.Ctl(Of TextBox)(f, "tbPlanNamingTemplate").Text = "<Id>"
                                                       PluginSession.Ctl(Of TextBox)(f, "tbElevNamingTemplate").Text = "<Id>"
                                                       ' The template under test names its views by Mark
                                                       ' and the other by Id, so only the template under
                                                       ' test sees the clash.
                                                       PluginSession.Ctl(Of TextBox)(f, template).Text = "<Mark>"
                                                       press(f, "cmdOK")
                                                   End Sub)
        ' The clash prompt is answered with Renumber.
        PluginSession.WhenShown("ARCWinputform", Sub(f) press(f, "cmdRenumber"))
        ' Accepts the value offered in the input line.
        PluginSession.WhenShown("InputLineForm", Sub(f) press(f, "cmdOK"))
        ' The command asks to be restarted. run still requires success.
        Assert.Contains("[ZentaDex] Please restart command to use remarked Curtain Walls", run("ARCWSchedule"))
        ' The first CW1 kept, the other walls numbered on past it.
        Assert.Equal({"CW1", "CW2", "CW3"}, {61, 62, 63}.Select(Function(i) param(doc.GetElement(New ElementId(i)), "Mark")))
    End Sub

    ' A curtain wall 10 feet long and high from x0 along y = -5: a grid line at its middle, a panel (of type 91) each side
    ' of it and a mullion at each end and on the grid line.
    Private Shared Function curtainWall(id As Integer, x0 As Integer, mark As String) As String
        ' The ids run from id to id + 6: the wall, its grid line, two panels, then three mullions.
        ' For id 61 at x0 = 0: grid at x = 5, panels from 0 to 5 and 5 to 10, mullions at x = 0, 5
        ' and 10.
        Dim lines = ln("Wall", "id=" & id, "name=Storefront", "cat=OST_Walls", "type=60", "level=2", "loc=C Line " & x0 & " -5 0 " & x0 + 10 & " -5 0", "x.height:d=10", "p.ALL_MODEL_MARK@Mark:s=" & mark) &
            ln("CurtainGridLine", "id=" & id + 1, "host=" & id, "loc=C Line " & x0 + 5 & " -5 0 " & x0 + 5 & " -5 10")
        ' i runs over the three mullion positions. Panels are added only for the first two, one
        ' between each pair of mullions.
        For i = 0 To 2
            ' Each panel's box is 0.1 thick around y = -5 (-5.05 to -4.95), 5 wide and 10 high.
            If i < 2 Then lines &= ln("Panel", "id=" & id + 2 + i, "name=Glazed", "cat=OST_CurtainWallPanels", "type=91", "host=" & id, "level=2", "x.bbmin:x=" & x0 + 5 * i & " -5.05 0", "x.bbmax:x=" & x0 + 5 * i + 5 & " -4.95 10")
            lines &= ln("Mullion", "id=" & id + 4 + i, "name=Rect", "cat=OST_CurtainWallMullions", "host=" & id, "level=2", "loc=C Line " & x0 + 5 * i & " -5 0 " & x0 + 5 * i & " -5 10")
        Next
        ' The lines of a second wall at id 71 (ids 71 to 77) do not collide with the first's 61 to
        ' 67.
        Return lines
    End Function

    <Fact>
    Public Sub ARCWScheduleMakesThePlanAndElevationOfEachCurtainWall()
        ' Two curtain walls marked CW-1 and CW-2, the system panel family with type 91, a
        ' dimension type, an elevation view family type, and a legend.
        Dim doc = PluginSession.Open(sample({}, ln("WallType", "id=60", "name=Storefront", "cat=OST_Walls", "x.kind:i=2") & curtainWall(61, 0, "CW-1") & curtainWall(71, 12, "CW-2") &
            ln("Family", "id=90", "name=System Panel", "x.familycategory:e=-2100011") & ln("PanelType", "id=91", "name=Glazed", "cat=OST_CurtainWallPanels", "host=90") &
            ln("DimensionType", "id=80", "name=Linear - 2.5mm Arial") & ln("ViewFamilyType", "id=81", "name=Elevation", "x.viewfamily:s=Elevation") &
            ln("View", "id=82", "name=Legend 1", "cat=OST_Views", "x.viewtype:s=Legend", "p.VIEW_SCALE:i=50")))
        PluginSession.WhenShown("ARCWScheduleForm", Sub(f)
                                                       ' No sheet, so only views are made.
                                                       PluginSession.Ctl(Of CheckBox)(f, "cbSheet").Checked = False
                                                       ' The view scale and extension typed again, each box emptied first.
                                                       For Each box In {"tbViewScale", "tbViewExtension"}
                                                           ' t is the box and typed its current text, kept so
                                                           ' the same value can be typed back.
                                                           Dim t = PluginSession.Ctl(Of TextBox)(f, box), typed = t.Text
                                                           t.Text = ""
                                                           t.Text = typed
                                                       Next
                                                       ' The legend's tags, the plug-in's families loaded (Yes).
                                                       PluginSession.Ctl(Of ComboBox)(f, "comboTagPlan").SelectedItem = "Load ARCurtainWallTag"
                                                       ' The elevation combo takes an already-named
                                                       ' family:type, and the other two load the plug-in's
                                                       ' families.
                                                       PluginSession.Ctl(Of ComboBox)(f, "comboTagElev").SelectedItem = "ARCurtainWallTag:ARCurtainWallTag"
                                                       PluginSession.Ctl(Of ComboBox)(f, "comboTagPanel").SelectedItem = "Load ARCurtainPanelTag"
                                                       press(f, "cmdOK")
                                                   End Sub)
        ' The log shown after the run.
        whenGrid()
        ' The form shows again and is then closed.
        PluginSession.WhenShown("ARCWScheduleForm", Sub(f) press(f, "cmdCancel"))
        run("ARCWSchedule")
        ' ViewType and the name are concatenated with &, the same way as the expected strings
        ' below, so the comparison holds whatever text the enum gives.
        Dim views = New FilteredElementCollector(doc).OfClass(GetType(Autodesk.Revit.DB.View)).Cast(Of Autodesk.Revit.DB.View).Select(Function(v) v.ViewType & " " & v.Name).ToList()
        Assert.Contains(ViewType.FloorPlan & " CurtainWall-CW-1", views)
        Assert.Contains(ViewType.FloorPlan & " CurtainWall-CW-2", views)
        Assert.Contains(ViewType.Elevation & " CurtainWall-CW-1", views)
        Assert.Contains(ViewType.Elevation & " CurtainWall-CW-2", views)
        ' Each wall tagged in its plan and elevation, each panel in the elevation.
        Dim tags = New FilteredElementCollector(doc).OfClass(GetType(IndependentTag)).Cast(Of IndependentTag)().
            Select(Function(t) DirectCast(doc.GetElement(t.OwnerViewId), Autodesk.Revit.DB.View).ViewType & " " & doc.GetElement(t.OwnerViewId).Name & " " &
                       DirectCast(doc.GetElement(t.GetTypeId()), FamilySymbol).FamilyName & " " & t.GetTaggedLocalElementIds().Single().IntegerValue).OrderBy(Function(t) t).ToList()
        ' For each wall, four tags: the wall in its plan and elevation, and its two panels, ids w
        ' + 2 and w + 3, in the elevation.
        Dim expected = {61, 71}.SelectMany(Function(w)
                                               ' The view name's suffix follows the wall: 61 is
                                               ' CW-1, 71 is CW-2.
                                               Dim v = " CurtainWall-CW-" & If(w = 61, 1, 2) & " "
                                               Return {ViewType.FloorPlan & v & "ARCurtainWallTag " & w, ViewType.Elevation & v & "ARCurtainWallTag " & w,
                                                       ViewType.Elevation & v & "ARCurtainPanelTag " & w + 2, ViewType.Elevation & v & "ARCurtainPanelTag " & w + 3}
                                           End Function)
        ' Both lists are sorted, so only the set of tags matters and not the order they were made
        ' in.
        Assert.Equal(expected.OrderBy(Function(t) t), tags)
    End Sub

    <Fact>
    Public Sub WallFinishesTapeTapesEachWallOfThePickedRoomWithItsFinishType()
        ' No tape families yet: the plug-in's are loaded (Yes), and a type made for each finish mark (its line text as offered).
        Dim doc = PluginSession.Open(finishes(""))
        ' Offset 0, single room, and Create ticked so missing tape types are made.
        PluginSession.WhenShown("wallFinishesTapeForm", Sub(f)
                                                           PluginSession.Ctl(Of TextBox)(f, "tbOffset").Text = "0"
                                                           PluginSession.Ctl(Of CheckBox)(f, "cbMulti").Checked = False
                                                           PluginSession.Ctl(Of CheckBox)(f, "cbCreate").Checked = True
                                                           press(f, "cmdTag")
                                                       End Sub)
        ' The two input lines are accepted with the text they offer, through the form's
        ' AcceptButton.
        PluginSession.WhenShown("InputLineForm", Sub(f) f.AcceptButton.PerformClick())
        PluginSession.WhenShown("InputLineForm", Sub(f) f.AcceptButton.PerformClick())
        ' Closes the form after the tapes are placed.
        PluginSession.WhenShown("wallFinishesTapeForm", Sub(f) press(f, "cmdCancel"))
        ' The logs the run shows (after each room picked: the office, then the meeting room; the categories made visible).
        For i = 1 To 3
            ' Three logs are answered in turn with OK.
            whenGrid()
        Next
        ' The run places tapes along the walls.
        run("wallFinishesTape")
        ' Along the office's four walls, in its plan: plaster on three, brick on the east wall.
        Dim tapes = New FilteredElementCollector(doc).OfClass(GetType(FamilyInstance)).Cast(Of FamilyInstance)().
            Where(Function(t) t.Symbol.Family.Name = "line_based_text" AndAlso t.OwnerViewId.IntegerValue = 20).
            Select(Function(t) DirectCast(t.Location, LocationCurve).Curve).Where(Function(c) c.GetEndPoint(0).X < 19.7 AndAlso c.GetEndPoint(0).Y > 0.3).ToList()
        ' The office's boundary has four segments, so there are four tapes in view 20 whose start
        ' points are inside the office's inset bounds.
        Assert.Equal(4, tapes.Count)
        ' The tape type made for B2 is named "Material-Mark-B2". It is picked out by its start at
        ' x = 19.672, the east finish face.
        Dim east = New FilteredElementCollector(doc).OfClass(GetType(FamilyInstance)).Cast(Of FamilyInstance)().
            Single(Function(t) t.Symbol.Name = "Material-Mark-B2" AndAlso Math.Abs(DirectCast(t.Location, LocationCurve).Curve.GetEndPoint(0).X - 19.672) < 0.001)
        ' Its end is also at x = 19.672, so it runs along the east wall.
        Assert.Equal(19.672, DirectCast(east.Location, LocationCurve).Curve.GetEndPoint(1).X, 3)
    End Sub

    <Fact>
    Public Sub WallFinishesTapeWithoutCreateSkipsTheWallsThatHaveNoTapeType()
        ' No tape types and Create unchecked: the picked rooms' walls get no tape (each logged), and the run goes on.
        Dim doc = PluginSession.Open(finishes(""))
        ' The same settings as before, but Create is off.
        PluginSession.WhenShown("wallFinishesTapeForm", Sub(f)
                                                           PluginSession.Ctl(Of TextBox)(f, "tbOffset").Text = "0"
                                                           PluginSession.Ctl(Of CheckBox)(f, "cbMulti").Checked = False
                                                           PluginSession.Ctl(Of CheckBox)(f, "cbCreate").Checked = False
                                                           press(f, "cmdTag")
                                                       End Sub)
        ' Closes the form at the end.
        PluginSession.WhenShown("wallFinishesTapeForm", Sub(f) press(f, "cmdCancel"))
        ' The logs it shows: the categories made visible, then one for each room picked.
        For i = 1 To 3
            ' Three logs are answered in turn.
            whenGrid()
        Next
        run("wallFinishesTape")
        ' No tape instances were placed, and the run still succeeded.
        Assert.Empty(New FilteredElementCollector(doc).OfClass(GetType(FamilyInstance)).Cast(Of FamilyInstance)().Where(Function(t) t.Symbol.Family.Name = "line_based_text"))
    End Sub

    ''' <summary>
    ''' Door type 11 gets width 3, height 7 and a box from -1.5 to 1.5 through the Replace. Type 30
    ''' is 2.5 wide. The template legend, view 40, has a plan and an elevation component of type 11
    ''' and a text note.
    ''' </summary>
    <Fact>
    Public Sub ARScheduleDrawsOneLegendPerDoorTypeFromTheTemplate()
        ' A legend template view "Doors Template": a plan and an elevation component of door type 11 and a sample text; two
        ' door types (3 and 2.5 wide, boxes in their family's coordinates), one placed of each; a dimension type, a line
        ' style. The chosen type parameter, Width, is added to the legend's text first.
        Dim doc = PluginSession.Open(sample({}, ln("FamilySymbol", "id=30", "name=0810 x 2134mm", "cat=OST_Doors", "host=10", "p:Width:d=2.5", "p:Height:d=7",
                                                   "x.bbmin:x=-1.25 0 0", "x.bbmax:x=1.25 0.5 7") &
            ln("FamilyInstance", "id=31", "name=0810 x 2134mm", "cat=OST_Doors", "type=30", "level=2", "host=6", "loc=P 40 10 0 1.5707963267949") &
            ln("DimensionType", "id=35", "name=Linear", "p:Text Size:d=0.01") &
            ln("Category", "id=36", "name=Thin Lines", "parent=OST_Lines") & ln("GraphicsStyle", "id=37", "name=Thin Lines", "x.cat:e=36", "x.styletype:i=0") &
            ln("View", "id=40", "name=Doors Template", "cat=OST_Views", "x.viewtype:s=Legend", "p.VIEW_SCALE:i=50") &
            ln("LegendComponent", "id=41", "cat=OST_LegendComponents", "ownerview=40", "loc=P 0 0 0", "x.component:e=11", "x.view:s=Floor Plan", "x.length:d=4") &
            ln("LegendComponent", "id=42", "cat=OST_LegendComponents", "ownerview=40", "loc=P 0 2 0", "x.component:e=11", "x.view:s=Elevation: Front") &
            ln("TextNote", "id=43", "cat=OST_TextNotes", "ownerview=40", "loc=P 3 5 0", "x.text:s=Sample")).
            Replace("host=10", "host=10" & vbTab & "p:Width:d=3" & vbTab & "p:Height:d=7" & vbTab & "x.bbmin:x=-1.5 0 0" & vbTab & "x.bbmax:x=1.5 0.5 7"))
        ' Picks the first listed parameter whose text starts with "Width", adds it and accepts.
        ' This form is opened by cmdParSet.
        PluginSession.WhenShown("parsFormatForm", Sub(f)
                                                     Dim lb = PluginSession.Ctl(Of ListBox)(f, "lbPars")
                                                     lb.SelectedItem = lb.Items.Cast(Of Object)().FirstOrDefault(Function(x) x.ToString().StartsWith("Width"))
                                                     press(f, "cmdAdd")
                                                     press(f, "cmdOK")
                                                 End Sub)
        ' The first showing chooses the template and legend type, then opens the parameter set.
        PluginSession.WhenShown("ARScheduleForm", Sub(f)
                                                     PluginSession.Ctl(Of ComboBox)(f, "comboViewTemplate").Text = "Doors Template"
                                                     PluginSession.Ctl(Of ComboBox)(f, "comboLegType").Text = "Doors"
                                                     press(f, "cmdParSet")
                                                 End Sub)
        ' The second showing accepts. The third, after the log, is closed.
        PluginSession.WhenShown("ARScheduleForm", Sub(f) press(f, "cmdOK"))
        whenGrid()
        PluginSession.WhenShown("ARScheduleForm", Sub(f) press(f, "cmdCancel"))
        run("ARSchedule")
        Dim legend = DirectCast(doc.GetElement(New ElementId(40)), Autodesk.Revit.DB.View)
        ' Everything owned by the legend view, after the run.
        Dim shown = New FilteredElementCollector(doc, legend.Id).ToElements()
        Dim comps = shown.Where(Function(e) e.Category?.Name = "Legend Components").ToList()
        ' Width from the bounding box in the legend view, along X.
        Dim width = Function(e As Element) e.BoundingBox(legend).Max.X - e.BoundingBox(legend).Min.X
        For Each t In {11, 30}
            ' The components of one door type, matched by their LEGEND_COMPONENT parameter.
            Dim mine = comps.Where(Function(e) e.Parameter(BuiltInParameter.LEGEND_COMPONENT).AsElementId().IntegerValue = t).ToList()
            ' The elevation component's name contains "(Elevation". The other is the plan.
            Dim elevation = mine.Single(Function(e) e.Name.Contains("(Elevation"))
            Dim plan = mine.Single(Function(e) Not e.Name.Contains("(Elevation"))
            ' Each elevation is as wide as its type: 3 for type 11, 2.5 for type 30.
            Assert.Equal(If(t = 11, 3.0, 2.5), width(elevation), 6)
            ' The plan component's width matches the elevation's.
            Assert.Equal(width(elevation), width(plan), 6)
        Next
        ' Four components: a plan and an elevation for each of the two types.
        Assert.Equal(4, comps.Count)
        Dim texts = shown.OfType(Of TextNote)().Select(Function(n) n.Text).ToList()
        ' Two text notes, one for each type.
        Assert.Equal(2, texts.Count)
        ' Type 11's width is 3 ft, 914.4 mm, shown as 914.
        Assert.Contains(texts, Function(x) x.EndsWith("Width: 914"))
        ' 2.5 ft is 762 mm.
        Assert.Contains(texts, Function(x) x.EndsWith("Width: 762"))
        Dim dims = shown.OfType(Of Dimension)().Select(Function(d) Math.Round(d.Value.Value, 6)).ToList()
        ' Two widths of each type (2.5 and 3) and a height of 7 for each, going by the values.
        Assert.Equal({2.5, 2.5, 3.0, 3.0, 7.0, 7.0}, dims.OrderBy(Function(v) v))
    End Sub

    <Fact>
    Public Sub ARScheduleOnATemplateOfTextNotesOnlyAsksForAComponentAndShowsTheFormAgain()
        ' The legend template holds only two text notes and no legend component.
        Dim doc = PluginSession.Open(sample({}, ln("DimensionType", "id=35", "name=Linear", "p:Text Size:d=0.01") &
            ln("Category", "id=36", "name=Thin Lines", "parent=OST_Lines") & ln("GraphicsStyle", "id=37", "name=Thin Lines", "x.cat:e=36", "x.styletype:i=0") &
            ln("View", "id=40", "name=Doors Template", "cat=OST_Views", "x.viewtype:s=Legend", "p.VIEW_SCALE:i=50") &
            ln("TextNote", "id=43", "cat=OST_TextNotes", "ownerview=40", "loc=P 3 5 0", "x.text:s=Sample") &
            ln("TextNote", "id=44", "cat=OST_TextNotes", "ownerview=40", "loc=P 3 8 0", "x.text:s=Note")))
        PluginSession.WhenShown("ARScheduleForm", Sub(f)
                                                     PluginSession.Ctl(Of ComboBox)(f, "comboViewTemplate").Text = "Doors Template"
                                                     PluginSession.Ctl(Of ComboBox)(f, "comboLegType").Text = "Doors"
                                                     ' OK is pressed with only notes in the template.
                                                     press(f, "cmdOK")
                                                 End Sub)
        Dim again = False
        ' The second showing marks that the form came back, then closes it.
        PluginSession.WhenShown("ARScheduleForm", Sub(f)
                                                     again = True
                                                     press(f, "cmdCancel")
                                                 End Sub)
        run("ARSchedule")
        ' The form was shown again.
        Assert.True(again)
        ' The legend still holds just its two notes, so nothing was drawn.
        Assert.Equal(2, New FilteredElementCollector(doc, New ElementId(40)).ToElements().Count)
    End Sub

    <Fact>
    Public Sub ARScheduleFilterEditedInTheComplexEditorComesBackAsItsRowsAlone()
        ' Three rows, the second joined by Or, edited to two rows joined by And: the simple rows give those two alone.
        PluginSession.Open(sample({}, ln("View", "id=40", "name=Doors Template", "cat=OST_Views", "x.viewtype:s=Legend", "p.VIEW_SCALE:i=50")))
        ' Reads the filter as the form shows it after editing.
        Dim filter As String = Nothing
        PluginSession.WhenShown("ARScheduleForm", Sub(f)
                                                     PluginSession.Ctl(Of ComboBox)(f, "comboViewTemplate").Text = "Doors Template"
                                                     PluginSession.Ctl(Of ComboBox)(f, "comboLegType").Text = "Doors"
                                                     ' Three rows: the second joined by "|" and the third
                                                     ' by "&". In VB "" is a single quote mark, so the
                                                     ' text is Width\=\"3\"|Height\=\"7\"&Mark\=\"A\".
                                                     PluginSession.Ctl(Of TextBox)(f, "tbFilter").Text = "Width\=\""3""|Height\=\""7""&Mark\=\""A"""
                                                     press(f, "cmdFilterSet")
                                                 End Sub)
        PluginSession.WhenShown("filterForm", Sub(f)
                                                 ' Clicked unfocused: Mono fails to remove a tab page that holds the focus.
                                                 PluginSession.Ctl(Of Button)(f, "cmdFilterComplex").PerformClick()
                                                 ' The complex editor's text is replaced with two
                                                 ' rows joined by "&".
                                                 PluginSession.Ctl(Of TextBox)(f, "tbFilterText").Text = "Width\=\""3""&Height\=\""7"""
                                                 ' Switching back to simple rebuilds the rows from
                                                 ' the text.
                                                 PluginSession.Ctl(Of Button)(f, "cmdFilterSimple").PerformClick()
                                                 ' press gives OK the focus before clicking.
                                                 press(f, "cmdOK")
                                             End Sub)
        PluginSession.WhenShown("ARScheduleForm", Sub(f)
                                                     ' Read before the box is cleared below.
                                                     filter = PluginSession.Ctl(Of TextBox)(f, "tbFilter").Text
                                                     ' Emptied again: the form keeps its filter for the next run.
                                                     PluginSession.Ctl(Of TextBox)(f, "tbFilter").Text = ""
                                                     press(f, "cmdCancel")
                                                 End Sub)
        run("ARSchedule")
        ' The two rows are kept, joined by "&", with "=" written as "Equals".
        Assert.Equal("Width\Equals\""3""&Height\Equals\""7""", filter)
    End Sub

    ' ---- references ----

    Private Shared Function descendants(c As Control) As IEnumerable(Of Control)
        ' Every control under c, each followed by its own descendants, at any depth.
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(descendants(x)))
    End Function

    ' A file dialog answered as a user types a path and presses its Open button.
    Private Shared Sub whenFileDialog(file As String)
        PluginSession.WhenShown("DialogForm", Sub(f)
                                                 ' The path box is taken as the first control whose
                                                 ' type is exactly ComboBox and whose text has no
                                                 ' "*", so a filter box showing a pattern is skipped.
                                                 descendants(f).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("*")).Text = file
                                                 ' Clicking the dialog's AcceptButton opens the path
                                                 ' typed.
                                                 DirectCast(f.AcceptButton, Button).PerformClick()
                                             End Sub)
    End Sub

    ' A folder dialog answered as a user chooses the folder and presses OK.
    Private Shared Sub whenFolderDialog(folder As String)
        ' Both dialogs are shown as a form named "DialogForm", so the order of registration
        ' decides which handler answers which dialog.
        PluginSession.WhenShown("DialogForm", Sub(f)
                                                 ' Reads the form's private "owner" field through
                                                 ' reflection to reach the FolderBrowserDialog that
                                                 ' shows it, so the folder can be set on the dialog
                                                 ' itself.
                                                 Dim owner = DirectCast(f.GetType().GetField("owner", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f), FolderBrowserDialog)
                                                 owner.SelectedPath = folder
                                                 ' Setting DialogResult closes the modal form as OK.
                                                 f.DialogResult = DialogResult.OK
                                             End Sub)
    End Sub

    <Fact>
    Public Sub UpdateReferencesPointsTheLinksOfAClosedModelAtTheFilesInANewFolder()
        ' A model is open, as a command needs, but the command works on the closed file.
        PluginSession.Open()
        ' A closed model whose link points at a folder that is gone; the linked file now lies in another folder.
        Dim dir = Path.Combine(tmp, "zentadex-refs-" & Guid.NewGuid().ToString("N"))
        ' The new folder holds the link target, and the host model sits in the folder above it.
        Directory.CreateDirectory(Path.Combine(dir, "new"))
        File.WriteAllText(Path.Combine(dir, "new", "linked.rvt"), ln("Document", "title=linked"))
        Dim host = Path.Combine(dir, "host.rvt")
        ' The link's path is stored with doubled backslashes. The log below reports it with single
        ' ones.
        File.WriteAllText(host, ln("Document", "title=host") & ln("RevitLinkType", "id=2", "name=linked.rvt", "x.extpath:s=C:\\old\\linked.rvt"))
        ' The host file is chosen first, then the folder to search.
        whenFileDialog(host)
        whenFolderDialog(Path.Combine(dir, "new"))
        ' The log of replaced links.
        Dim log = whenGrid()
        run("updateReferences")
        Dim found = Path.Combine(dir, "new", "linked.rvt")
        ' The row gives the old path, then the new file's full path.
        Assert.Contains("Replaced|C:\old\linked.rvt|with|" & found, log)
        ' The result is read from the file's transmission data and not from an opened model.
        Dim td = TransmissionData.ReadTransmissionData(ModelPathUtils.ConvertUserVisiblePathToModelPath(host))
        ' The file is marked as transmitted, so the new path is used when it is opened.
        Assert.True(td.IsTransmitted)
        ' Link id 2's last saved reference now points at the found file.
        Assert.Equal(found, ModelPathUtils.ConvertModelPathToUserVisiblePath(td.GetLastSavedReferenceData(New ElementId(2)).GetPath()))
    End Sub

    <Fact>
    Public Sub FixRefHidesThePickedViewsMarkInTheViewChosenFromItsReferences()
        ' A section whose mark the user clicks in the plan; the plan is on a sheet.
        Dim doc = PluginSession.Open(sample({"x.picks:s=5 5 0"}, ln("ViewSection", "id=30", "name=Section 1", "cat=OST_Views", "loc=P 5 5 0 0", "x.viewtype:s=Section")))
        ' Collects each listed item as its two texts joined by "|".
        Dim listed As New List(Of String)
        PluginSession.WhenShown("fixRefForm", Sub(f)
                                                 Dim lv = PluginSession.Ctl(Of ListView)(f, "lvFind")
                                                 For Each i As ListViewItem In lv.Items
                                                     listed.Add(i.Text & "|" & i.SubItems(1).Text)
                                                     ' Only the row whose second text is "Level 1",
                                                     ' quotes included, is selected, and the others are
                                                     ' deselected.
                                                     i.Selected = i.SubItems(1).Text = """Level 1"""
                                                 Next
                                                 ' press gives Hide the focus first.
                                                 press(f, "cmdHide")
                                             End Sub)
        ' The pick at (5, 5, 0) chooses the section mark.
        run("fixRef")
        ' The views of sheets where the mark shows, quoted as listed.
        Assert.Contains("""A101 - Ground Floor Plan""|""Level 1""", listed)
        ' Section 30 is hidden in view 20, the plan.
        Assert.True(doc.GetElement(New ElementId(30)).IsHidden(DirectCast(doc.GetElement(New ElementId(20)), Autodesk.Revit.DB.View)))
    End Sub

    ' ---- ghost families ----

    <Fact>
    Public Sub ExtraFamsGivesThePickedRoomsTheChosenGhostType()
        ' The project has no extra families file yet: the plug-in's sample is copied beside it, into its folder. The office's
        ' door is selected too, for a new ghost type.
        Dim doc = PluginSession.Open(sample({}).Replace("s=101-1", "s=101-1" & vbTab & "sel=1").Replace("host=10", "host=10" & vbTab & "p.ALL_MODEL_TYPE_MARK:s=D1"))
        ' tempFile("") gives a unique name, used here as a folder. CreateDirectory's result gives
        ' its full path.
        Dim dir = Directory.CreateDirectory(tempFile("")).FullName
        ' Saving gives the project a folder. The extra families file is looked for in that folder.
        doc.SaveAs(Path.Combine(dir, "project.rvt"))
        PluginSession.WhenShown("extraFamsForm", Sub(f)
                                                    ' Comments is the parameter that holds each room's
                                                    ' ghost type.
                                                    PluginSession.Ctl(Of ComboBox)(f, "comboGhostPar").Text = "Comments"
                                                    press(f, "cmdAssignType")
                                                End Sub)
        ' The first grid lists the ghost types. "*Workstation" is picked.
        whenGrid("*Workstation")
        ' The types again after the picks: closed; then the log.
        whenGrid(button:="cmdCancel")
        ' The log of assigned rooms.
        Dim log = whenGrid()
        ' Then the picked door's type is exported to the file as a new ghost type, named and described as offered.
        PluginSession.WhenShown("extraFamsForm", Sub(f) press(f, "cmdCreateType"))
        ' Two input lines, name then description, are each accepted with the text they offer.
        PluginSession.WhenShown("InputLineForm", Sub(f) f.AcceptButton.PerformClick())
        PluginSession.WhenShown("InputLineForm", Sub(f) f.AcceptButton.PerformClick())
        ' Catches the log of the new type.
        whenGrid()
        PluginSession.WhenShown("extraFamsForm", Sub(f) press(f, "cmdCancel"))
        ' The first run covers the assignment and the new type.
        run("extraFams")
        ' The picks: the office and the meeting room.
        Assert.Equal({"*Workstation", "*Workstation", ""}, {14, 15, 16}.Select(Function(n) If(param(doc.GetElement(New ElementId(n)), "Comments"), "")))
        ' The log names the ghost value and the room, each in quotes.
        Assert.Contains("Assigned ghost room value ""*Workstation"" to room ""Office""", log)
        ' Only one workbook is in the folder, the copied sample under its fixed name.
        Assert.Equal({Path.Combine(dir, "extrafamilies.xlsx")}, Directory.GetFiles(dir, "*.xlsx"))
        Using wb As New ClosedXML.Excel.XLWorkbook(Path.Combine(dir, "extrafamilies.xlsx"))
            ' The first two used cells of column 1: the sample's type, then the new one.
            Assert.Equal({"*Workstation", "*New Type"}, wb.Worksheet(1).Column(1).CellsUsed().Select(Function(c) c.GetString()).Take(2))
            ' The door type's row, under the sample's header: its type mark, path, family, type and category.
            Assert.Equal({"D1", "", "Single-Flush", "0915 x 2134mm", "Doors"}, Enumerable.Range(1, 5).Select(Function(c) wb.Worksheet(1).Cell(4, c).GetString()))
        End Using
        ' The new type assigned to the picked rooms, then unghosted: each gets the door, found in the project by its family.
        PluginSession.WhenShown("extraFamsForm", Sub(f)
                                                    ' The same parameter as in the first run.
                                                    PluginSession.Ctl(Of ComboBox)(f, "comboGhostPar").Text = "Comments"
                                                    press(f, "cmdAssignType")
                                                End Sub)
        ' This time the new type is picked.
        whenGrid("*New Type")
        ' As before, the type list's second showing is closed, and the log is then answered.
        whenGrid(button:="cmdCancel")
        whenGrid()
        PluginSession.WhenShown("extraFamsForm", Sub(f) press(f, "cmdUnGhost"))
        ' Catches the unghosting log.
        Dim unghosted = whenGrid()
        PluginSession.WhenShown("extraFamsForm", Sub(f) press(f, "cmdCancel"))
        run("extraFams")
        ' One family inserted from the ghost type into the office.
        Assert.Contains("Inserted 1 families from GhostType ""*New Type"" to ""Office""", unghosted)
        ' Counts the instances of door type 11 after unghosting. The inserted doors use the
        ' sample's door type, found by its family.
        Assert.Equal(4, New FilteredElementCollector(doc).OfClass(GetType(FamilyInstance)).Cast(Of FamilyInstance)().Count(Function(i) i.Symbol.Id.IntegerValue = 11))
    End Sub

    ' ---- favourites ----

    ' The rows that the favourites list shows when it is next shown, then closed.
    Private Shared Function whenFavouritesListed() As List(Of String)
        ' Filled when the list shows. Each row is all of its subitems' texts joined by "|".
        Dim listed As New List(Of String)
        PluginSession.WhenShown("FavFileMultipicklist", Sub(f)
                                                           listed.AddRange(PluginSession.Ctl(Of ListView)(f, "lvFind").Items.Cast(Of ListViewItem)().
                                                               Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(x) x.Text))))
                                                           ' Cancel closes the list after it is read.
                                                           press(f, "cmdCancel")
                                                       End Sub)
        Return listed
    End Function

    <Fact>
    Public Sub MyFavouritesAddsTheActiveViewToTheFavouritesItLists()
        PluginSession.Open()
        ' The first showing adds the active view. The list is then read on its next showing.
        PluginSession.WhenShown("FavFileMultipicklist", Sub(f) press(f, "cmdAddCurView"))
        Dim listed = whenFavouritesListed()
        run("myFavourites")
        ' The view's name, its view type and its id, 20.
        Assert.Equal({"Level 1|FloorPlan|20"}, listed)
    End Sub
    ' The three selected rooms are added as items and the office removed: the list shows the other two, one a row.
    <Fact>
    Public Sub MyFavouritesRemovesTheChosenEntryAndListsTheRest()
        ' Element 16 is marked as selected too, along with the rooms that the sample already
        ' marks.
        PluginSession.Open(sample({}).Replace("id=16" & vbTab, "id=16" & vbTab & "sel=1" & vbTab))
        PluginSession.WhenShown("FavFileMultipicklist", Sub(f) press(f, "cmdAddItem"))
        PluginSession.WhenShown("FavFileMultipicklist", Sub(f)
                                                           ' The Office row is found by its text and removed.
                                                           PluginSession.Ctl(Of ListView)(f, "lvFind").Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "Office").Selected = True
                                                           press(f, "cmdRemove")
                                                       End Sub)
        Dim listed = whenFavouritesListed()
        run("myFavourites")
        ' The other two rooms are left, each with its category and id.
        Assert.Equal({"Meeting|Rooms|15", "Store|Rooms|16"}, listed)
    End Sub
End Class
