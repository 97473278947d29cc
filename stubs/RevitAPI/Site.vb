' Plain stand-in for the host API's link instances (RevitLinkInstance), toposurfaces (Architecture.TopographySurface,
' TopographyEditScope) and displacement elements (DisplacementElement), written from the plug-in's calls.
' A link instance names its model file in the bag ("linkpath", relative to the host model's folder) and is placed by
' its location point and rotation. A toposurface keeps its points in the bag ("points": "x y z" separated by ";").
Namespace Autodesk.Revit.DB

    Partial Public Class RevitLinkInstance
        ' The linked model, opened once by the application; Nothing when the link names no file that exists.
        Public Function GetLinkDocument() As Document
            Dim path = GetProp(Of String)("linkpath", "")
            If path = "" Then Return Nothing
            If Doc.PathName <> "" Then path = IO.Path.Combine(IO.Path.GetDirectoryName(Doc.PathName), path)
            path = IO.Path.GetFullPath(path)
            Dim app = Doc.Application
            Dim linked = app.DocumentList.FirstOrDefault(Function(d) String.Equals(d.PathName, path, StringComparison.OrdinalIgnoreCase))
            If linked Is Nothing AndAlso IO.File.Exists(path) Then
                linked = ModelFile.Read(path, app)
                linked.Linked = True
                app.DocumentList.Add(linked)
            End If
            Return linked
        End Function

    End Class

    Partial Public Class DisplacementElement
        ' Shows the elements moved by the displacement in the view (bag "displaced", "displacement", "parent").
        Public Shared Function Create(document As Document, elementsToDisplace As ICollection(Of ElementId), displacement As XYZ,
                                      ownerView As View, parentDisplacementElement As DisplacementElement) As DisplacementElement
            Dim d = document.AddElement(New DisplacementElement() With {.OwnerViewIdValue = ownerView.Id})
            d.SetProp("displaced", elementsToDisplace.ToList())
            d.SetProp("displacement", displacement)
            If parentDisplacementElement IsNot Nothing Then d.SetProp("parent", parentDisplacementElement.Id)
            Return d
        End Function

        ' Model elements: with a category, not types, not views, not owned by a view.
        Public Shared Function IsAllowedAsDisplacedElement(element As Element) As Boolean
            Return element IsNot Nothing AndAlso Not TypeOf element Is ElementType AndAlso Not TypeOf element Is View AndAlso element.CategoryId <> ElementId.InvalidElementId AndAlso
                   element.OwnerViewIdValue = ElementId.InvalidElementId
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.DB.Architecture

    Partial Public Class TopographySurface

        Public Function GetPoints() As IList(Of XYZ)
            Return If(PointList, New List(Of XYZ))
        End Function

        ' The points on the outline of the surface in plan (their convex hull), counter-clockwise.
        Public Function GetBoundaryPoints() As IList(Of XYZ)
            Dim pts = If(PointList, New List(Of XYZ)).OrderBy(Function(p) p.X).ThenBy(Function(p) p.Y).ToList()
            If pts.Count < 3 Then Return pts
            Dim cross = Function(o As XYZ, a As XYZ, b As XYZ) (a.X - o.X) * (b.Y - o.Y) - (a.Y - o.Y) * (b.X - o.X)
            Dim hull As New List(Of XYZ)
            For Each pass In {pts, Enumerable.Reverse(pts).ToList()}
                Dim start = hull.Count
                For Each p In pass
                    While hull.Count >= start + 2 AndAlso cross(hull(hull.Count - 2), hull(hull.Count - 1), p) <= 0
                        hull.RemoveAt(hull.Count - 1)
                    End While
                    hull.Add(p)
                Next
                hull.RemoveAt(hull.Count - 1)
            Next
            Return hull
        End Function

        Public ReadOnly Property IsAssociatedWithBuildingPad As Boolean
            Get
                Return GetProp(Of Boolean)("pad", False)
            End Get
        End Property

        ' Points at the plan position of an existing point are left out.
        Public Sub AddPoints(points As IList(Of XYZ))
            Dim list = If(PointList, New List(Of XYZ))
            For Each p In points
                If Not list.Any(Function(q) Math.Abs(q.X - p.X) < XYZ.Tolerance AndAlso Math.Abs(q.Y - p.Y) < XYZ.Tolerance) Then list.Add(p)
            Next
            PointList = list
        End Sub

        Public Sub ChangePointElevation(point As XYZ, elevation As Double)
            Dim list = If(PointList, New List(Of XYZ))
            Dim i = list.FindIndex(Function(q) q.IsAlmostEqualTo(point, 0.000001))
            If i < 0 Then Throw New ArgumentException("The point is not a point of the surface.")
            list(i) = New XYZ(point.X, point.Y, elevation)
            PointList = list
        End Sub
    End Class

    ' Edits of a toposurface's points; they are made on the surface as they come, and Cancel puts back the points that the
    ' surface had at Start.
    Partial Public Class TopographyEditScope : Implements IDisposable
        Private surfaceId As ElementId
        Private ReadOnly document As Document
        Private startPoints As List(Of XYZ)

        Public Sub New(document As Document, transactionName As String)
            Me.document = document
        End Sub

        Public Function Start(topoSurfaceId As ElementId) As ElementId
            surfaceId = topoSurfaceId
            startPoints = CType(document.GetElement(topoSurfaceId), TopographySurface).PointList
            Return surfaceId
        End Function

        Public ReadOnly Property IsActive As Boolean
            Get
                Return surfaceId IsNot Nothing
            End Get
        End Property

        Public Sub Cancel()
            CType(document.GetElement(surfaceId), TopographySurface).PointList = startPoints
            surfaceId = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Public Function Commit(failuresPreprocessor As IFailuresPreprocessor) As TransactionStatus
            surfaceId = Nothing
            Return TransactionStatus.Committed
        End Function
    End Class

End Namespace
