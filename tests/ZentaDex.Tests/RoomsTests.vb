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

    ' The numbering row of the doors, windows and elevations dialog, cell by cell in its column order. Mono's CommitEdit
    ' sets the current cell's value again, which the dialog's value-changed handler answers with another commit, without
    ' end: a validator that refuses stops Mono's commit before it sets the value.
    Private Shared Sub numberRow(f As Form, ParamArray cells() As String)
        Dim grid = PluginSession.Ctl(Of DataGridView)(f, "dgDoor")
        AddHandler grid.CellValidating, Sub(s, e) e.Cancel = True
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

    <Fact>
    Public Sub BatchRenumberAnythingMovesTheChosenValuesOfThePickedCategory()
        Dim doc = PluginSession.Open(model({12}))
        PluginSession.WhenShown("distRenumAllBatchForm", Sub(f)
                                                             PluginSession.Ctl(Of DataGridView)(f, "dgNos").SelectAll()
                                                             PluginSession.Ctl(Of TextBox)(f, "tbInc").Text = "2"
                                                             press(f, "cmdProcess")
                                                         End Sub)
        PluginSession.WhenShown("dataViewGridForm", AddressOf ok)
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumAllBatch"))
        Assert.Equal({"103-1", "104-1"}, {12, 13}.Select(Function(i) par(doc, i, "Mark")))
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
End Class
