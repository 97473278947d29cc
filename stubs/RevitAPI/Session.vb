' Plain stand-in for the rest of the host's application and user interface members that the plug-in calls
' (Autodesk.Revit.ApplicationServices and .UI): the running add-in's id, the add-in folders, the journal,
' picking from the selection, open views, dockable panes and posted commands. There is no user, so a pick
' answers with the document's selected elements that the caller's filter allows (none: the pick is
' cancelled, as when the user presses Esc), a point pick is always cancelled, and what asks the user to
' place something cannot be done.
Namespace Autodesk.Revit.ApplicationServices

    Partial Public Class Application
        ' The add-in being run; the host program sets it from the add-in's manifest before calling it.
        Public Property ActiveAddInId As DB.AddInId

        ' The stand-in's add-in folders, under the user's and the machine's application data.
        Public ReadOnly Property CurrentUserAddinsLocation As String
            Get
                Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CADHostStandIn", "Addins", "2023")
            End Get
        End Property

        Public ReadOnly Property AllUsersAddinsLocation As String
            Get
                Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "CADHostStandIn", "Addins", "2023")
            End Get
        End Property

        ' The session's journal, a text file in the temporary folder: it grows by a line with each command that the host
        ' program runs and each committed transaction (Record).
        Public ReadOnly Property RecordingJournalFilename As String
            Get
                Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "CADHostStandIn-journal-" & System.Diagnostics.Process.GetCurrentProcess().Id & ".txt")
                If Not IO.File.Exists(path) Then IO.File.WriteAllText(path, "")
                Return path
            End Get
        End Property

        Public Sub Record(what As String)
            IO.File.AppendAllText(RecordingJournalFilename, "' " & Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & what & vbCrLf)
        End Sub
    End Class

    Partial Public Class ControlledApplication
        Public ReadOnly Property ActiveAddInId As DB.AddInId
            Get
                Return App.ActiveAddInId
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.Revit.DB
    Partial Public Class Element
        ' Copy/monitor links are saved in the bag: "monitors" lists the monitored elements of this document,
        ' "monitorslink" (Boolean) marks an element that monitors one in a linked model.
        Public Function IsMonitoringLocalElement() As Boolean
            Return IdList("monitors").Any()
        End Function

        Public Function IsMonitoringLinkElement() As Boolean
            Return GetProp(Of Boolean)("monitorslink", False)
        End Function
    End Class
End Namespace

Namespace Autodesk.Revit.UI

    Partial Public Class UIControlledApplication
        Public ReadOnly Property ActiveAddInId As DB.AddInId
            Get
                Return App.ActiveAddInId
            End Get
        End Property
    End Class

    Partial Public Class UIApplication
        ' No dockable pane is registered here.
        Public Function GetDockablePane(id As DockablePaneId) As DockablePane
            Throw New Exceptions.InvalidOperationException("No dockable pane is registered with the id " & id.Guid.ToString() & ".")
        End Function

        ' The host would run its command after the add-in returns; the stand-in has no commands of its own.
        Public Sub PostCommand(commandId As RevitCommandId)
        End Sub
    End Class

    Partial Public Class DockablePaneId
        Public ReadOnly Property Guid As Guid

        Public Sub New(guid As Guid)
            Me.Guid = guid
        End Sub
    End Class

    Public Class DockablePane
        Private Sub New()
        End Sub

        Public Sub Show()
        End Sub

        Public Sub Hide()
        End Sub
    End Class

    Partial Public Class RevitCommandId
        Private ReadOnly id As Integer

        Private Sub New(id As Integer)
            Me.id = id
        End Sub

        Public Shared Function LookupPostableCommandId(postableCommand As Integer) As RevitCommandId
            Return New RevitCommandId(postableCommand)
        End Function
    End Class

    Partial Public Class UIDocument
        Public Function GetOpenUIViews() As IList(Of UIView)
            Return UIView.OpenViewIds(Document).Select(Function(id) New UIView(Document, id)).ToList()
        End Function

        ' Placing an element type needs the user, so it cannot be done.
        Public Function CanPlaceElementType(elementType As DB.ElementType) As Boolean
            Return False
        End Function

        Public Sub PostRequestForElementTypePlacement(elementType As DB.ElementType)
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.UI.Selection

    Partial Public Class Selection
        ' Some callers write Selection.ObjectType.Element where Selection names this class.
        Public NotInheritable Class ObjectType
            Private Sub New()
            End Sub

            Public Const Element As UI.Selection.ObjectType = UI.Selection.ObjectType.Element
            Public Const PointOnElement As UI.Selection.ObjectType = UI.Selection.ObjectType.PointOnElement
            Public Const Face As UI.Selection.ObjectType = UI.Selection.ObjectType.Face
            Public Const LinkedElement As UI.Selection.ObjectType = UI.Selection.ObjectType.LinkedElement
        End Class

        ' The selected (and preselected) elements that the filter allows and that have not been picked yet, as
        ' references (with the point clicked on them); only whole elements of this document can be picked.
        Private Function Picks(objectType As UI.Selection.ObjectType, filter As ISelectionFilter, Optional preSelected As IList(Of DB.Reference) = Nothing, Optional onlyOne As Boolean = False) As List(Of DB.Reference)
            Dim found As New List(Of DB.Reference)
            If objectType = UI.Selection.ObjectType.Element Then
                Dim ids = Doc.SelectedIds.AsEnumerable()
                If preSelected IsNot Nothing Then ids = ids.Concat(preSelected.Select(Function(r) r.ElementId))
                For Each id In ids.Distinct().Where(Function(i) Not Doc.PickedIds.Contains(i))
                    Dim e = Doc.GetElement(id)
                    If e IsNot Nothing AndAlso (filter Is Nothing OrElse filter.AllowElement(e)) Then found.Add(New DB.Reference(e.Id, "", ClickedAt(e)))
                Next
            End If
            ' A face is clicked where the model file says (the Document line's "facepicks": references in their stable
            ' form, joined by ";"), each on an element not yet picked since the command began.
            If objectType = UI.Selection.ObjectType.Face Then
                For Each s In If(TryCast(Doc.GetProp("facepicks"), String), "").Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim r = DB.Reference.ParseFromStableRepresentation(Doc, s)
                    If Not Doc.PickedIds.Contains(r.ElementId) AndAlso (filter Is Nothing OrElse filter.AllowReference(r, Nothing)) Then found.Add(r)
                Next
            End If
            ' Else faces are clicked at the points that the model file lists (see FacePicks).
            If found.Count = 0 AndAlso (objectType = UI.Selection.ObjectType.PointOnElement OrElse objectType = UI.Selection.ObjectType.Face) Then found.AddRange(FacePicks(filter, onlyOne))
            If objectType = UI.Selection.ObjectType.Element AndAlso found.Count = 0 Then found.AddRange(ElementClick(filter))
            If found.Count = 0 Then Throw New Exceptions.OperationCanceledException("The pick was cancelled.")
            If onlyOne Then found.RemoveRange(1, found.Count - 1)
            For Each r In found
                Doc.PickedIds.Add(r.ElementId)
            Next
            Return found
        End Function

        ' Where the user clicks a picked element: its location point, the start of its curve, or else the middle of its box.
        Private Shared Function ClickedAt(e As DB.Element) As DB.XYZ
            If TypeOf e.Location Is DB.LocationPoint Then Return DirectCast(e.Location, DB.LocationPoint).Point
            If TypeOf e.Location Is DB.LocationCurve Then Return DirectCast(e.Location, DB.LocationCurve).Curve.GetEndPoint(0)
            Dim bb = e.BoundingBox(Nothing)
            Return If(bb Is Nothing, Nothing, (bb.Min + bb.Max) / 2)
        End Function

        ' With nothing of the selection left to pick (a command may clear it first), the element placed at the next point
        ' that the model file lists ("picks") is clicked there.
        Private Function ElementClick(filter As ISelectionFilter) As List(Of DB.Reference)
            Dim found As New List(Of DB.Reference)
            Dim pts = DB.ModelFile.Points(If(TryCast(Doc.GetProp("picks"), String), ""))
            If Doc.PickedPoints >= pts.Count Then Return found
            Dim p = pts(Doc.PickedPoints)
            Dim e = Doc.Elements.FirstOrDefault(Function(x) (TypeOf x.Location Is DB.LocationPoint OrElse TypeOf x.Location Is DB.LocationCurve) AndAlso
                                                    ClickedAt(x).IsAlmostEqualTo(p) AndAlso (filter Is Nothing OrElse filter.AllowElement(x)))
            If e Is Nothing Then Return found
            Doc.PickedPoints += 1
            found.Add(New DB.Reference(e.Id, "", p))
            Return found
        End Function

        ' Faces are clicked at the points that the model file lists for the user to click ("picks", as PickPoint hands
        ' them out): each click is a reference to the face there of an element that the filter allows.
        Private Function FacePicks(filter As ISelectionFilter, onlyOne As Boolean) As List(Of DB.Reference)
            Dim pts = DB.ModelFile.Points(If(TryCast(Doc.GetProp("picks"), String), ""))
            Dim found As New List(Of DB.Reference)
            While Doc.PickedPoints < pts.Count AndAlso Not (onlyOne AndAlso found.Count = 1)
                Dim p = pts(Doc.PickedPoints)
                Doc.PickedPoints += 1
                For Each e In Doc.Elements.Where(Function(x) filter Is Nothing OrElse filter.AllowElement(x))
                    Dim f = e.FlatGeometry(True).OfType(Of DB.Solid)().SelectMany(Function(s) s.FaceList).FirstOrDefault(Function(x) x.Ref IsNot Nothing AndAlso x.Project(p) IsNot Nothing AndAlso x.Project(p).Distance < 0.001)
                    Dim r = If(f Is Nothing, Nothing, New DB.Reference(e.Id, f.Ref.Geo, p))
                    If r IsNot Nothing AndAlso (filter Is Nothing OrElse filter.AllowReference(r, p)) Then
                        found.Add(r)
                        Exit For
                    End If
                Next
            End While
            Return found
        End Function

        Public Function PickObject(objectType As UI.Selection.ObjectType, Optional statusPrompt As String = "") As DB.Reference
            Return Picks(objectType, Nothing, onlyOne:=True)(0)
        End Function

        Public Function PickObject(objectType As UI.Selection.ObjectType, selectionFilter As ISelectionFilter, Optional statusPrompt As String = "") As DB.Reference
            Return Picks(objectType, selectionFilter, onlyOne:=True)(0)
        End Function

        Public Function PickObjects(objectType As UI.Selection.ObjectType, Optional statusPrompt As String = "") As IList(Of DB.Reference)
            Return Picks(objectType, Nothing)
        End Function

        Public Function PickObjects(objectType As UI.Selection.ObjectType, selectionFilter As ISelectionFilter, Optional statusPrompt As String = "") As IList(Of DB.Reference)
            Return Picks(objectType, selectionFilter)
        End Function

        Public Function PickObjects(objectType As UI.Selection.ObjectType, selectionFilter As ISelectionFilter, statusPrompt As String, pPreSelected As IList(Of DB.Reference)) As IList(Of DB.Reference)
            Return Picks(objectType, selectionFilter, pPreSelected)
        End Function

        ' The points that the model file lists for the user to click (the Document line's "picks": "x y z;x y z"), each
        ' handed out once in turn since the command began; then a pick is cancelled, as Esc does.
        Public Function PickPoint(Optional statusPrompt As String = "") As DB.XYZ
            Dim pts = DB.ModelFile.Points(If(TryCast(Doc.GetProp("picks"), String), ""))
            If Doc.PickedPoints >= pts.Count Then Throw New Exceptions.OperationCanceledException("The point pick was cancelled.")
            Doc.PickedPoints += 1
            Return pts(Doc.PickedPoints - 1)
        End Function

        Public Function PickPoint(snapSettings As ObjectSnapTypes, statusPrompt As String) As DB.XYZ
            Return PickPoint(statusPrompt)
        End Function
    End Class

End Namespace
