' Plain stand-in for the host API's revisions (Revision, RevisionCloud), written from the plug-in's calls.
' A revision keeps its data in its bag: description (s), number (s), sequence (i), issued (b), issuedby (s).
' Without a saved sequence number, revisions count 1, 2, ... in the order of their ids; without a saved
' revision number, the sequence number is shown.
' A revision cloud is owned by its view and hosted by its revision (deleting either deletes it); its box is
' that of its curves.
Namespace Autodesk.Revit.DB

    Partial Public Class Revision
        Public Property Description As String
            Get
                Return GetProp(Of String)("description", "")
            End Get
            Set(value As String)
                SetProp("description", value)
            End Set
        End Property

        Public Property Issued As Boolean
            Get
                Return GetProp(Of Boolean)("issued", False)
            End Get
            Set(value As Boolean)
                SetProp("issued", value)
            End Set
        End Property

        Public Property IssuedBy As String
            Get
                Return GetProp(Of String)("issuedby", "")
            End Get
            Set(value As String)
                SetProp("issuedby", value)
            End Set
        End Property

        Public ReadOnly Property SequenceNumber As Integer
            Get
                Return GetProp(Of Integer)("sequence", Doc.Elements.OfType(Of Revision)().ToList().IndexOf(Me) + 1)
            End Get
        End Property

        Public ReadOnly Property RevisionNumber As String
            Get
                Return GetProp(Of String)("number", SequenceNumber.ToString(CultureInfo.InvariantCulture))
            End Get
        End Property
    End Class

    Partial Public Class RevisionCloud
        Public Shared Function Create(document As Document, view As View, revisionId As ElementId, curves As IList(Of Curve)) As RevisionCloud
            If Not TypeOf document.GetElement(revisionId) Is Revision Then Throw New ArgumentException("No revision of this id.")
            If curves Is Nothing OrElse curves.Count = 0 Then Throw New ArgumentException("A revision cloud needs curves.")
            Dim cloud As New RevisionCloud() With {.OwnerViewIdValue = view.Id, .HostId = revisionId}
            cloud.SaveBox(curves.SelectMany(Function(c) {c.GetEndPoint(0), c.GetEndPoint(1)}))
            Return document.AddElement(cloud)
        End Function

        Public ReadOnly Property RevisionId As ElementId
            Get
                Return HostId
            End Get
        End Property
    End Class

End Namespace
