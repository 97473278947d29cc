''' <summary>
''' The renumbering commands, run as their ribbon buttons run them on the sample model (rooms 101 Office and 102
''' Meeting selected, room 201 Store not; doors 101-1 and 102-1 open into rooms 101 and 102).
''' </summary>
Public Class RenumberTests

    ''' <summary>
    ''' Finds a room by its current Number, so a room that has been renumbered is no longer found
    ''' under its old number, and First throws when no room matches. The tests therefore take Ids
    ''' before a run when they need the same rooms afterwards.
    ''' </summary>
    Private Shared Function room(doc As Document, number As String) As Element
        Return New FilteredElementCollector(doc).OfCategory(BuiltInCategory.OST_Rooms).First(Function(r) r.LookupParameter("Number").AsString() = number)
    End Function

    ' The Renumber Rooms dialog filled and Modify pressed, the log applied, the dialog closed when it comes back.
    Private Shared Sub renumberRooms(prefix As String, start As String, places As String, Optional more As Action(Of Form) = Nothing)
        ' The handlers are registered before Run, one for each time a form appears, in that order:
        ' the filled dialog, then the log, then the reopened dialog that Cancel closes.
        PluginSession.WhenShown("RenumRoomsform", Sub(f)
                                             PluginSession.Ctl(Of TextBox)(f, "tbPrefix").Text = prefix
                                             PluginSession.Ctl(Of TextBox)(f, "tbStart").Text = start
                                             ' The suffix is cleared each time because the dialog
                                             ' keeps a run's settings for the next run. Without
                                             ' this, a suffix saved by an earlier test would be
                                             ' added to every number.
                                             PluginSession.Ctl(Of TextBox)(f, "tbSuf").Text = ""
                                             ' The places argument is the name of a radio button,
                                             ' for example "rbSig2" for two places, so start "7"
                                             ' gives "07".
                                             PluginSession.Ctl(Of RadioButton)(f, places).Checked = True
                                             ' This runs after the standard fields are set and
                                             ' before Modify, so a test can tick extra boxes or
                                             ' change those fields.
                                             If more IsNot Nothing Then more(f)
                                             PluginSession.Ctl(Of Button)(f, "cmdModify").PerformClick()
                                         End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PluginSession.Ctl(Of Button)(f, "cmdOK").PerformClick())
        PluginSession.WhenShown("RenumRoomsform", Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
        ' The ribbon command's result text must report success.
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumRooms"))
    End Sub

    <Fact>
    Public Sub RenumberRoomsNumbersEachPickedRoomAndItsDoorsInTurn()
        Dim doc = PluginSession.Open()
        ' The Ids are taken now because after the run neither room can be found by 101 or 102.
        Dim office = room(doc, "101").Id, meeting = room(doc, "102").Id
        ' Prefix B, start 7 and two places number the picked rooms in turn: the office becomes B07
        ' and the meeting room B08.
        renumberRooms("B", "7", "rbSig2", Sub(f) PluginSession.Ctl(Of CheckBox)(f, "cbDoors").Checked = True)
        Assert.Equal("B07", doc.GetElement(office).LookupParameter("Number").AsString())
        Assert.Equal("B08", doc.GetElement(meeting).LookupParameter("Number").AsString())
        ' Room 201 is not picked, so it is still found under 201.
        Assert.Equal("201", room(doc, "201").LookupParameter("Number").AsString())
        ' Each door takes its room's new number.
        Assert.Equal({"B07-1", "B08-1"}, {12, 13}.Select(Function(i) doc.GetElement(New ElementId(i)).LookupParameter("Mark").AsString()))
    End Sub

    <Fact>
    Public Sub RenumberRoomsChangesOnlyTheDoorsOfRoomsOfItsNameAndViewsOfLongNumbers()
        ' Every sel=1 is stripped from the sample, so only the added lab (id 30) is picked. Door
        ' 31 opens into the lab. Door 32 has a mark holding A-101 but opens into room 15. View 33
        ' has A-101 inside its name.
        Dim lines = File.ReadAllLines(Path.Combine(Path.GetDirectoryName(GetType(RenumberTests).Assembly.Location), "sample.model")).
            Select(Function(l) l.Replace(vbTab & "sel=1", "")).Concat({
            "Architecture.Room	id=30	cat=OST_Rooms	level=2	loc=P 5 -5 0 0	x.boundary:s=Line 0 -10 0 10 -10 0;Line 10 -10 0 10 0 0;Line 10 0 0 0 0 0;Line 0 0 0 0 -10 0	p.ROOM_NUMBER@Number:s=A-101	p.ROOM_NAME@Name:s=Lab	sel=1",
            "FamilyInstance	id=31	name=0915 x 2134mm	cat=OST_Doors	type=11	level=2	loc=P 5 -10 0 0	x.toroom:e=30	p.ALL_MODEL_MARK@Mark:s=A-101-1",
            "FamilyInstance	id=32	name=0915 x 2134mm	cat=OST_Doors	type=11	level=2	loc=P 30 20 0 0	x.toroom:e=15	p.ALL_MODEL_MARK@Mark:s=A-101-2",
            "ViewPlan	id=33	name=Lab A-101 Plan	cat=OST_Views	type=17	level=2	x.viewtype:s=FloorPlan	p.VIEW_SCALE:i=50"})
        Dim doc = PluginSession.Open(String.Join(vbLf, lines))
        ' Start 1 with two places turns A-101 into B01, and that text replaces A-101 in the lab's
        ' door mark and in the view name.
        renumberRooms("B", "1", "rbSig2", Sub(f)
                                              PluginSession.Ctl(Of CheckBox)(f, "cbDoors").Checked = True
                                              PluginSession.Ctl(Of CheckBox)(f, "cbViews").Checked = True
                                              PluginSession.Ctl(Of CheckBox)(f, "cbNotes").Checked = False
                                          End Sub)
        ' The meeting room's door keeps the lab's old number; the office's door (101-1) is not the lab's.
        Assert.Equal({"B01", "B01-1", "A-101-2", "101-1"}, {"Number", "Mark", "Mark", "Mark"}.Zip({30, 31, 32, 12}, Function(n, i) doc.GetElement(New ElementId(i)).LookupParameter(n).AsString()))
        Assert.Equal("Lab B01 Plan", doc.GetElement(New ElementId(33)).Name)
    End Sub

    ' Another room named Office (A-102) has a door whose mark holds 101: it keeps it.
    <Fact>
    Public Sub RenumberRoomsLeavesTheDoorsOfAnotherRoomOfTheSameName()
        ' Only the line for room 14 keeps its pick. The tab after "id=14" stops a longer id such
        ' as 140 from matching.
        Dim lines = File.ReadAllLines(Path.Combine(Path.GetDirectoryName(GetType(RenumberTests).Assembly.Location), "sample.model")).
            Select(Function(l) If(l.Contains("id=14" & vbTab), l, l.Replace(vbTab & "sel=1", ""))).Concat({
            "Architecture.Room	id=30	cat=OST_Rooms	level=2	loc=P 5 -5 0 0	x.boundary:s=Line 0 -10 0 10 -10 0;Line 10 -10 0 10 0 0;Line 10 0 0 0 0 0;Line 0 0 0 0 -10 0	p.ROOM_NUMBER@Number:s=A-102	p.ROOM_NAME@Name:s=Office",
            "FamilyInstance	id=31	name=0915 x 2134mm	cat=OST_Doors	type=11	level=2	loc=P 5 -10 0 0	x.toroom:e=30	p.ALL_MODEL_MARK@Mark:s=101-2"})
        Dim doc = PluginSession.Open(String.Join(vbLf, lines))
        ' Office 101 becomes B01, and its door 12 goes from 101-1 to B01-1. Door 31's mark 101-2
        ' also holds 101 but belongs to the other Office, A-102.
        renumberRooms("B", "1", "rbSig2", Sub(f) PluginSession.Ctl(Of CheckBox)(f, "cbDoors").Checked = True)
        Assert.Equal({"B01-1", "101-2"}, {12, 31}.Select(Function(i) doc.GetElement(New ElementId(i)).LookupParameter("Mark").AsString()))
    End Sub

    ' Three places step every letter of a lettered number, a Z to A.
    <Fact>
    Public Sub RenumberRoomsInThreePlacesStepsEveryLetter()
        Dim doc = PluginSession.Open()
        Dim office = room(doc, "101").Id, meeting = room(doc, "102").Id
        ' From AZB, the next number steps each letter: A to B, Z to A, B to C, giving BAC.
        renumberRooms("", "AZB", "rbSig3")
        Assert.Equal({"AZB", "BAC"}, {office, meeting}.Select(Function(i) doc.GetElement(i).LookupParameter("Number").AsString()))
    End Sub

    ' The prefix of a run is kept for the next one; one typed and then cancelled is not.
    <Fact>
    Public Sub RenumberRoomsKeepsTheSettingsOfARunButNotOfACancel()
        PluginSession.Open()
        ' This first run sets only the prefix, leaving the other fields as the dialog offers them.
        PluginSession.WhenShown("RenumRoomsform", Sub(f)
                                             PluginSession.Ctl(Of TextBox)(f, "tbPrefix").Text = "K"
                                             PluginSession.Ctl(Of Button)(f, "cmdModify").PerformClick()
                                         End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PluginSession.Ctl(Of Button)(f, "cmdOK").PerformClick())
        ' Z is typed and then cancelled, which ends the first run.
        PluginSession.WhenShown("RenumRoomsform", Sub(f)
                                             PluginSession.Ctl(Of TextBox)(f, "tbPrefix").Text = "Z"
                                             PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick()
                                         End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumRooms"))
        ' The second run's dialog fills this through the closure; it stays Nothing if the dialog
        ' never shows.
        Dim prefix As String = Nothing
        PluginSession.WhenShown("RenumRoomsform", Sub(f)
                                             prefix = PluginSession.Ctl(Of TextBox)(f, "tbPrefix").Text
                                             PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick()
                                         End Sub)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumRooms"))
        ' K comes from the run that was applied. Had the cancelled input been saved, this would
        ' read Z.
        Assert.Equal("K", prefix)
    End Sub
End Class
