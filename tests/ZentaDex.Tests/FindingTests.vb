''' <summary>
''' The modeless forms of group 6 (finding): each command leaves its form open, which then works the model through its
''' external event as a user works it between commands; each test closes the form it opened, as the user closes it.
''' The sample model: rooms 101 Office (14) and 102 Meeting (15) selected, 201 Store (16) not; five walls of type 4 on
''' Level 1, whose plan (20) is the active view.
''' </summary>
Public Class FindingTests

    Private Shared ReadOnly Office As New ElementId(14), Meeting As New ElementId(15)

    Private Shared Function Model(ParamArray lines As String()) As String
        Return File.ReadAllText("sample.model") & vbLf & String.Join(vbLf, lines) & vbLf
    End Function

    ' The form that the command left open, worked step by step as a user works it: after each step the host is idle and
    ' runs the requests that the form raised, which leave the form, if still open, enabled again. The last step closes
    ' the form (a form left open is closed here). What the host printed meanwhile (its message boxes) is returned.
    Private Shared Function Work(formClass As String, ParamArray steps As Action(Of Form)()) As String
        Dim output As New StringWriter(), console = System.Console.Out
        Dim shown = Function() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = formClass).ToList()
        Dim left As List(Of Form) = Nothing
        System.Console.SetOut(output)
        Try
            For Each s In steps
                PluginSession.Drive(formClass, s)
                Dim enabled = False
                PluginSession.OnUi(Sub()
                                       left = shown()
                                       enabled = left.All(Function(f) f.Controls.Cast(Of Control)().All(Function(c) c.Enabled))
                                   End Sub)
                Assert.True(enabled, formClass & " stays disabled after its request")
            Next
        Finally
            System.Console.SetOut(console)
            PluginSession.OnUi(Sub() shown().ForEach(Sub(f) f.Close()))
        End Try
        Assert.True(left.Count = 0, formClass & " stays open after the step that closes it")
        Return output.ToString()
    End Function

    ' A grid dialog: every row picked and its button pressed (its click handled before the dialog closes, as on Windows).
    Private Shared Sub PickAll(f As Form)
        Dim grid = PluginSession.Ctl(Of DataGridView)(f, "DataGridView")
        For Each r As DataGridViewRow In grid.Rows
            r.Selected = True
        Next
        Dim ok = PluginSession.Ctl(Of Button)(f, "cmdOK"), result = ok.DialogResult
        ok.DialogResult = DialogResult.None
        ok.PerformClick()
        f.DialogResult = result
    End Sub

    Private Shared Function Rows(grid As DataGridView) As String
        Return String.Join(" | ", grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(";", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))))
    End Function

    <Fact>
    Public Sub IdShowsTheTextTyped()
        PluginSession.Open()
        Assert.Contains("modelessID: Succeeded", PluginSession.Run("ZentaDex.modelessID"))
        Assert.Contains("[ZentaDex] 1234 -> OK", Work("modelessIDForm", Sub(f)
                                                                          PluginSession.Ctl(Of TextBox)(f, "tbText").Text = "1234"
                                                                          PluginSession.Ctl(Of Button)(f, "cmdOK").PerformClick()
                                                                      End Sub, Sub(f) f.Close()))
    End Sub

    <Fact>
    Public Sub FindListsMatchesAndDeletesThePickedOne()
        Dim doc = PluginSession.Open(Model("ViewFamilyType	id=61	name=3D View	x.viewfamily:s=ThreeDimensional"))
        Assert.Contains("modalFindForm: Succeeded", PluginSession.Run("ZentaDex.modalFindForm"))
        PluginSession.WhenShown("zoomToForm", Sub(f)
                                                  PluginSession.Ctl(Of CheckBox)(f, "cb3DIso").Checked = True
                                                  PluginSession.Ctl(Of Button)(f, "cmdOK").PerformClick()
                                              End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf PickAll)
        Dim listed As String = Nothing
        Work("FindForm", Sub(f)
                             PluginSession.Ctl(Of TextBox)(f, "tbFind").Text = "office"
                             PluginSession.Ctl(Of Button)(f, "cmdAll").PerformClick()
                             PluginSession.Ctl(Of CheckBox)(f, "cbIncPars").Checked = False
                             PluginSession.Ctl(Of Button)(f, "cmdOK").PerformClick()
                             Dim grid = PluginSession.Ctl(Of DataGridView)(f, "dgFind")
                             listed = Rows(grid)
                             grid.SelectAll()
                             grid.ContextMenuStrip.Items("miProcess").PerformClick()
                             ' The host is idle before the next press (the dialogs' drivers hold for this step only).
                             ExternalEvent.RunRaised()
                             Assert.True(grid.Enabled)
                             grid.SelectAll()
                             grid.ContextMenuStrip.Items("miDelete").PerformClick()
                         End Sub, Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
        Assert.Equal("Office;Room;14;", listed)
        ' Processed with "3D Zoom Isolated": a 3D view of it, with the scope boxes hidden.
        Dim view3d = New FilteredElementCollector(doc).OfClass(GetType(View3D)).Cast(Of View3D).Single()
        Assert.False(doc.Settings.Categories.Item(BuiltInCategory.OST_VolumeOfInterest).Visible(view3d))
        Assert.Null(doc.GetElement(Office))
        Assert.NotNull(doc.GetElement(Meeting))
    End Sub

    ' A wall picked before its type, then the type: the type is deleted first, and the wall, gone with it, is logged.
    <Fact>
    Public Sub FindDeleteLogsAPickedWallThatWentWithItsType()
        Dim doc = PluginSession.Open(Model("WallType	id=50	name=Brick	cat=OST_Walls", "Wall	id=51	name=Brick	cat=OST_Walls	type=50	level=2	loc=C Line 0 -5 0 10 -5 0"))
        Assert.Contains("modalFindForm: Succeeded", PluginSession.Run("ZentaDex.modalFindForm"))
        Dim log As String = Nothing
        PluginSession.WhenShown("dataViewGridForm", Sub(f)
                                                       log = Rows(PluginSession.Ctl(Of DataGridView)(f, "DataGridView"))
                                                       PickAll(f)
                                                   End Sub)
        Work("FindForm", Sub(f)
                             PluginSession.Ctl(Of TextBox)(f, "tbFind").Text = "Brick"
                             PluginSession.Ctl(Of Button)(f, "cmdAll").PerformClick()
                             PluginSession.Ctl(Of Button)(f, "cmdOK").PerformClick()
                             Dim grid = PluginSession.Ctl(Of DataGridView)(f, "dgFind")
                             grid.ClearSelection()
                             grid.Rows(1).Selected = True
                             grid.Rows(0).Selected = True
                             grid.ContextMenuStrip.Items("miDelete").PerformClick()
                         End Sub, Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
        Assert.Equal("Deleted;Brick; | FAILED Deletion: 51;Element no longer exists;", log)
        ' No transaction is left open.
        Assert.False(doc.IsModifiable)
    End Sub

    <Fact>
    Public Sub QuickSelectSavesTheTickedGroupAsASelectionSet()
        Dim doc = PluginSession.Open(File.ReadAllText("sample.model").Replace("Wall" & vbTab & "id=5", "Wall" & vbTab & "id=5" & vbTab & "sel=1"))
        Dim walls As String() = Nothing
        Assert.Contains("modalQSForm: Succeeded", PluginSession.Run("ZentaDex.modalQSForm"))
        PluginSession.WhenShown("InputLineForm", Sub(f)
                                                     PluginSession.Ctl(Of TextBox)(f, "TextBox1").Text = "Picked rooms"
                                                     f.AcceptButton.PerformClick()
                                                 End Sub)
        Assert.Contains("Selected 2 items", Work("modelessQuickSelectForm", Sub(f)
                                                                               PluginSession.Ctl(Of ComboBox)(f, "comboGroup").SelectedItem = "Category"
                                                                               Dim tv = PluginSession.Ctl(Of ListView)(f, "tv")
                                                                               CObj(tv).Expand(CObj(tv.Items.Cast(Of ListViewItem).Single(Function(i) i.Text.Contains("Walls"))).RowObject)
                                                                               walls = tv.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
                                                                               PluginSession.Ctl(Of ListView)(f, "tv").Items.Cast(Of ListViewItem).Single(Function(i) i.Text.Contains("Rooms")).Checked = True
                                                                               PluginSession.Ctl(Of CheckBox)(f, "cbIsolate").Checked = False
                                                                               PluginSession.Ctl(Of CheckBox)(f, "cbSaveSet").Checked = True
                                                                               PluginSession.Ctl(Of Button)(f, "cmdSelect").PerformClick()
                                                                           End Sub, Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick()))
        Dim saved = New FilteredElementCollector(doc).OfClass(GetType(SelectionFilterElement)).Cast(Of SelectionFilterElement).Single()
        Assert.Equal("Picked rooms", saved.Name)
        Assert.Equal({Office, Meeting}, saved.GetElementIds())
        ' Walls, expanded, list their type's family.
        Assert.Contains(walls, Function(t) t.Contains("Basic Wall"))
    End Sub

    ' AND with nothing ticked selects nothing (the user's OR setting put back on close).
    <Fact>
    Public Sub QuickSelectAndWithNothingTickedFindsNoItems()
        PluginSession.Open()
        Assert.Contains("modalQSForm: Succeeded", PluginSession.Run("ZentaDex.modalQSForm"))
        Assert.Contains("No items found", Work("modelessQuickSelectForm", Sub(f)
                                                                              PluginSession.Ctl(Of RadioButton)(f, "rbAnd").Checked = True
                                                                              PluginSession.Ctl(Of CheckBox)(f, "cbSaveSet").Checked = False
                                                                              PluginSession.Ctl(Of Button)(f, "cmdSelect").PerformClick()
                                                                          End Sub, Sub(f)
                                                                                       PluginSession.Ctl(Of RadioButton)(f, "rbOR").Checked = True
                                                                                       PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick()
                                                                                   End Sub))
    End Sub

    <Fact>
    Public Sub ListImportsShowsEachImportWithItsViewAndDeletesIt()
        Dim doc = PluginSession.Open(Model("Category	id=60	name=survey.dwg", "ElementType	id=50	name=survey.dwg", "ImportInstance	id=51	name=survey.dwg	cat=60	type=50	ownerview=20	x.linked:b=1"))
        Assert.Contains("modalListImportsForm: Succeeded", PluginSession.Run("ZentaDex.modalListImportsForm"))
        PluginSession.WhenShown("dataViewGridForm", AddressOf PickAll)
        Dim listed As String = Nothing
        Work("ImportsForm", Sub(f)
                                Dim grid = PluginSession.Ctl(Of DataGridView)(f, "dgImports")
                                listed = Rows(grid)
                                grid.Rows(0).Selected = True
                                PluginSession.Ctl(Of Button)(f, "cmdDelImport").PerformClick()
                            End Sub, Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
        Assert.StartsWith("survey.dwg;51;True;True;False;NA;20;FloorPlan:Level 1: On Sheet: ""Ground Floor Plan"": count - 1", listed)
        Assert.Null(doc.GetElement(New ElementId(51)))
        Assert.Null(doc.GetElement(New ElementId(50)))
    End Sub

    ' An import of no view, listed after one hidden in its view, is not hidden.
    <Fact>
    Public Sub ListImportsShowsAnImportOfNoViewNotHidden()
        PluginSession.Open(Model("Category	id=60	name=survey.dwg", "ElementType	id=50	name=survey.dwg", "ImportInstance	id=51	name=survey.dwg	cat=60	type=50	ownerview=20",
                                 "ImportInstance	id=52	name=survey.dwg	cat=60	type=50").Replace("name=Level 1	cat=OST_Views", "name=Level 1	cat=OST_Views	x.hidden:E=51"))
        Assert.Contains("modalListImportsForm: Succeeded", PluginSession.Run("ZentaDex.modalListImportsForm"))
        Dim listed As String = Nothing
        Work("ImportsForm", Sub(f)
                                listed = Rows(PluginSession.Ctl(Of DataGridView)(f, "dgImports"))
                                PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick()
                            End Sub)
        Assert.Contains("survey.dwg;51;False;True;True;NA;20;", listed)
        Assert.Contains("survey.dwg;52;False;True;False;NA;;is global;", listed)
    End Sub

    <Fact>
    Public Sub DesignOptionsColourTheirElementsInTheCurrentView()
        Dim doc = PluginSession.Open(Model("Element	id=50	name=Entrance", "FillPatternElement	id=49	name=Solid fill",
                                           "DesignOption	id=51	name=Canopy	p.OPTION_SET_ID:e=50	p.OPTION_SET_ID_PARAM:e=50	x.primary:b=1",
                                           "DesignOption	id=52	name=Porch	p.OPTION_SET_ID:e=50	p.OPTION_SET_ID_PARAM:e=50",
                                           "Wall	id=53	name=Generic - 200mm	cat=OST_Walls	type=4	level=2	loc=C Line 0 -5 0 10 -5 0	x.designoption:e=52",
                                           "Architecture.Room	id=54	name=	cat=OST_Rooms	level=2	p.ROOM_NUMBER@Number:s=103	x.designoption:e=52",
                                           "ViewPlan	id=30	name=Level 2	cat=OST_Views	type=17	level=3	x.viewtype:s=FloorPlan	p.VIEW_SCALE:i=100",
                                           "ViewDrafting	id=31	name=Notes	cat=OST_Views	x.viewtype:s=DraftingView	p.VIEW_SCALE:i=1"))
        Assert.Contains("modaldesoptsForm: Succeeded", PluginSession.Run("ZentaDex.modaldesoptsForm"))
        Dim listed As String = Nothing
        Work("desOptsForm", Sub(f)
                                PluginSession.Ctl(Of CheckBox)(f, "cbHideMain").Checked = True
                                PluginSession.Ctl(Of Button)(f, "cmdOverCurrent").PerformClick()
                                listed = Rows(PluginSession.Ctl(Of DataGridView)(f, "dgViews"))
                            End Sub, Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
        ' The option's wall and room on Level 1 are listed in Level 1's plan, its room in the room schedule: not in Level 2's
        ' plan nor in the drafting view.
        Assert.Matches("^Entrance;Porch;Level 1;FloorPlan;52;20;[^|]* \| Entrance;Porch;Room Schedule;Schedule;52;22;[^|]*$", listed)
        Assert.True(doc.ActiveView.GetElementOverrides(New ElementId(53)).ProjectionLineColor.IsValid)
        Assert.False(doc.ActiveView.GetElementOverrides(New ElementId(5)).ProjectionLineColor.IsValid)
        ' Hide main model hides the plan's main model walls, not the levels nor the project information.
        Assert.True(doc.GetElement(New ElementId(5)).IsHidden(doc.ActiveView))
        Assert.False({2, 3, 24}.Any(Function(i) doc.GetElement(New ElementId(i)).IsHidden(doc.ActiveView)))
        ' Clear Overrides for Current View, with Hide Main Model Elements, clears the option's colours and unhides the main model.
        Assert.Contains("modaldesoptsForm: Succeeded", PluginSession.Run("ZentaDex.modaldesoptsForm"))
        Work("desOptsForm", Sub(f)
                                PluginSession.Ctl(Of CheckBox)(f, "cbHideMain").Checked = True
                                PluginSession.Ctl(Of Button)(f, "cmdCurrRemOverride").PerformClick()
                            End Sub, Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
        Assert.False(doc.ActiveView.GetElementOverrides(New ElementId(53)).ProjectionLineColor.IsValid)
        Assert.False(doc.GetElement(New ElementId(5)).IsHidden(doc.ActiveView))
    End Sub

    ' The family finder's search draws each family's thumbnail through WPF, which Mono lacks; its Cancel button closes
    ' the form through its external event.
    <Fact>
    Public Sub FindFamilyCancelClosesTheFormThroughItsRequest()
        PluginSession.Open()
        Assert.Contains("modalfindfamForm: Succeeded", PluginSession.Run("ZentaDex.modalfindfamForm"))
        Work("findfamForm", Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
    End Sub
End Class
