''' <summary>
''' The commands on views, sheets and visibility, run as their ribbon buttons run them on the sample model (level 1 plan
''' id 20 active, sheet A101 id 21 showing it through viewport 23) with what each job works on added.
''' </summary>
Public Class ViewsTests
    Private Shared ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "views-" & Guid.NewGuid.ToString("N"))).FullName

    ' The sample model with more lines.
    Private Shared Function Open(ParamArray lines() As String) As Document
        Dim sample = File.ReadAllText(Path.Combine(Path.GetDirectoryName(GetType(ViewsTests).Assembly.Location), "sample.model"))
        Return PluginSession.Open(sample & String.Join(vbLf, lines) & vbLf)
    End Function

    ' A button of a dialog pressed as a user presses it: it takes the focus, then clicks.
    Private Shared Sub Press(f As Form, name As String)
        Dim b = PluginSession.Ctl(Of Button)(f, name)
        f.ActiveControl = b
        b.PerformClick()
    End Sub

    ' The rows of a grid whose first cell holds one of the ids, selected as a user picks them.
    Private Shared Sub PickRows(f As Form, grid As String, ParamArray ids() As Integer)
        Dim g = PluginSession.Ctl(Of DataGridView)(f, grid)
        g.ClearSelection()
        For Each r As DataGridViewRow In g.Rows
            If ids.Contains(CInt(r.Cells(0).Value)) Then r.Selected = True
        Next
    End Sub

    Private Shared Sub Check(f As Form, ParamArray boxes() As String)
        For Each b In boxes
            PluginSession.Ctl(Of CheckBox)(f, b.TrimStart("-"c)).Checked = Not b.StartsWith("-")
        Next
    End Sub

    Private Shared Function Owned(doc As Document, view As Integer) As List(Of Element)
        Return New FilteredElementCollector(doc).WhereElementIsNotElementType().Where(Function(e) e.OwnerViewId.IntegerValue = view).ToList()
    End Function

    Private Shared Function Elements(Of T As Element)(doc As Document) As List(Of T)
        Return New FilteredElementCollector(doc).OfClass(GetType(T)).Cast(Of T).ToList()
    End Function

    Private Const TitleBlock As String = "Family	id=30	name=A1 Sheet	x.familycategory:e=-2100067" & vbLf &
        "FamilySymbol	id=31	name=A1	cat=OST_TitleBlocks	host=30"

    <Fact>
    Public Sub AddSheetsCreatesTheSheetsOfTheListWithTheirTitleBlocksAndNumbers()
        Dim doc = Open(TitleBlock)
        Dim list = Path.Combine(dir, "sheets.csv")
        File.WriteAllText(list, "Sheet Name,titleBlockFamily,titleBlockType,Sheet Number" & vbCrLf & "Sections,A1 Sheet,A1,A201" & vbCrLf & "Details,A1 Sheet,A1,A301" & vbCrLf)
        PluginSession.WhenShown("AddSheetsForm", Sub(f)
                                                    PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = list
                                                    Press(f, "cmdCreate")
                                                End Sub)
        Dim output = PluginSession.Run("ZentaDex.AddSheets")
        Assert.Contains("Created 2 sheets", output)
        Dim sheets = Elements(Of ViewSheet)(doc).Where(Function(s) s.Id.IntegerValue <> 21).ToList()
        Assert.Equal({"Sections A201", "Details A301"}, sheets.Select(Function(s) s.Name & " " & s.SheetNumber))
        Assert.All(sheets, Sub(s) Assert.Equal(31, New FilteredElementCollector(doc, s.Id).OfCategory(BuiltInCategory.OST_TitleBlocks).WhereElementIsNotElementType().Single().GetTypeId().IntegerValue))
    End Sub

    Private Const Section As String = "ViewFamilyType	id=40	name=Building Section	x.viewfamily:s=Section" & vbLf &
        "ViewSection	id=41	name=Section A	cat=OST_Views	type=40	x.viewtype:s=Section	x.origin:x=10 -5 0	x.right:x=1 0 0	x.up:x=0 0 1	x.viewdir:x=0 -1 0	x.crop.min:x=-12 -1 0	x.crop.max:x=12 12 30	p:View Scale:i=50	p:Far Clipping:i=1	p:Far Clip Offset:d=30"

    <Fact>
    Public Sub AddViewsExportsTheSectionsAndCreatesThePickedOnesAgainFromTheFile()
        Dim doc = Open(Section)
        Dim list = Path.Combine(dir, "views.xlsx")
        PluginSession.WhenShown("AddViewsForm", Sub(f)
                                                   PluginSession.Ctl(Of TextBox)(f, "tbFile").Text = list
                                                   Press(f, "cmdViewExport")
                                               End Sub)
        PluginSession.WhenShown("AddViewsForm", Sub(f) Press(f, "cmdViewImport"))
        PluginSession.WhenShown("multipickForm", Sub(f)
                                                    PluginSession.Ctl(Of ListBox)(f, "lbMulti").SelectedIndex = 0
                                                    Press(f, "cmdOK")
                                                End Sub)
        PluginSession.WhenShown("AddViewsForm", Sub(f) Press(f, "cmdCancel"))
        Dim output = PluginSession.Run("ZentaDex.AddViews")
        Assert.Contains("Exported 1 views", output)
        Dim made = Elements(Of ViewSection)(doc).Single(Function(v) v.Id.IntegerValue <> 41)
        Assert.Equal("Section A1", made.Name)
        Assert.Equal(50, made.Scale)
    End Sub

    Private Const SecondPlan As String = "ViewPlan	id=50	name=Level 1 - Furniture	cat=OST_Views	type=17	level=2	x.viewtype:s=FloorPlan	p:View Scale:i=100"

    <Fact>
    Public Sub DuplicateViewDetailsCopiesTheActiveViewsTextAndLinesToThePickedView()
        Dim doc = Open(SecondPlan, "TextNote	id=51	cat=OST_TextNotes	ownerview=20	loc=P 5 5 0 0	x.text:s=North",
                       "DetailLine	id=52	cat=OST_Lines	ownerview=20	loc=C Line 0 0 0 5 0 0")
        PluginSession.WhenShown("dupviewspecForm", Sub(f)
                                                      PickRows(f, "dgv", 50)
                                                      Check(f, "cbAnn", "cbDet", "-cbDel", "-cbOver", "-cbOpen", "-cbCheckDiff")
                                                      Press(f, "cmdOK")
                                                  End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) Press(f, "cmdOK"))
        Dim output = PluginSession.Run("ZentaDex.dupviewspec")
        Dim copied = Owned(doc, 50)
        Assert.Equal("North", copied.OfType(Of TextNote).Single().Text)
        Assert.Single(copied.OfType(Of DetailLine))
        Assert.Equal(2, Owned(doc, 20).Count)
    End Sub
End Class
