''' <summary>
''' The rooms and numbers commands, run as their ribbon buttons run them.
''' </summary>
Public Class RoomsTests

    Private Shared Function room(doc As Document, number As String) As Element
        Return New FilteredElementCollector(doc).OfCategory(BuiltInCategory.OST_Rooms).First(Function(r) r.LookupParameter("Number").AsString() = number)
    End Function

    Private Shared Function mark(doc As Document, id As Integer) As String
        Return doc.GetElement(New ElementId(id)).LookupParameter("Mark").AsString()
    End Function

    <Fact>
    Public Sub BatchRenumberMovesTheChosenRoomsOnAndTheirDoors()
        Dim doc = PluginSession.Open()
        Dim office = room(doc, "101").Id, meeting = room(doc, "102").Id
        PluginSession.WhenShown("RenumRoomsBatchForm", Sub(f)
                                                           Dim lb = PluginSession.Ctl(Of ListBox)(f, "lbRms")
                                                           lb.SetSelected(0, True)
                                                           lb.SetSelected(1, True)
                                                           PluginSession.Ctl(Of TextBox)(f, "tbInc").Text = "1"
                                                           PluginSession.Ctl(Of CheckBox)(f, "cbDoors").Checked = True
                                                           PluginSession.Ctl(Of Button)(f, "cmdProcess").PerformClick()
                                                       End Sub)
        PluginSession.WhenShown("dataViewGridForm", Sub(f) PluginSession.Ctl(Of Button)(f, "cmdOK").PerformClick())
        Dim out = PluginSession.Run("ZentaDex.distRenumRoomsBatch")
        Assert.Contains("Succeeded", out)
        Assert.Equal("102", doc.GetElement(office).LookupParameter("Number").AsString())
        Assert.Equal("103", doc.GetElement(meeting).LookupParameter("Number").AsString())
        Assert.Equal({"102-1", "103-1"}, {mark(doc, 12), mark(doc, 13)})
    End Sub
End Class
