''' <summary>
''' The renumbering commands, run as their ribbon buttons run them on the sample model (rooms 101 Office and 102
''' Meeting selected, room 201 Store not; doors 101-1 and 102-1 open into rooms 101 and 102).
''' </summary>
Public Class RenumberTests

    Private Shared Function room(doc As Document, number As String) As Element
        Return New FilteredElementCollector(doc).OfCategory(BuiltInCategory.OST_Rooms).First(Function(r) r.LookupParameter("Number").AsString() = number)
    End Function

    <Fact>
    Public Sub RenumberRoomsNumbersEachPickedRoomAndItsDoorsInTurn()
        Dim doc = PluginSession.Open()
        Dim office = room(doc, "101").Id, meeting = room(doc, "102").Id
        PluginSession.WhenShown("RenumRoomsform", Sub(f)
                                             PluginSession.Ctl(Of TextBox)(f, "tbPrefix").Text = "B"
                                             PluginSession.Ctl(Of TextBox)(f, "tbStart").Text = "7"
                                             PluginSession.Ctl(Of TextBox)(f, "tbSuf").Text = ""
                                             PluginSession.Ctl(Of RadioButton)(f, "rbSig2").Checked = True
                                             PluginSession.Ctl(Of CheckBox)(f, "cbDoors").Checked = True
                                             PluginSession.Ctl(Of Button)(f, "cmdModify").PerformClick()
                                         End Sub)
        ' The log of associated changes: Apply keeps them.
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PluginSession.Ctl(Of Button)(f, "cmdOK").PerformClick())
        ' The dialog again for another round: closed.
        PluginSession.WhenShown("RenumRoomsform", Sub(f) PluginSession.Ctl(Of Button)(f, "cmdCancel").PerformClick())
        Assert.Contains("Succeeded", PluginSession.Run("ZentaDex.distRenumRooms"))
        Assert.Equal("B07", doc.GetElement(office).LookupParameter("Number").AsString())
        Assert.Equal("B08", doc.GetElement(meeting).LookupParameter("Number").AsString())
        Assert.Equal("201", room(doc, "201").LookupParameter("Number").AsString())
        ' Each door takes its room's new number.
        Assert.Equal({"B07-1", "B08-1"}, {12, 13}.Select(Function(i) doc.GetElement(New ElementId(i)).LookupParameter("Mark").AsString()))
    End Sub
End Class
