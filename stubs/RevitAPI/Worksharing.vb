' Plain stand-in for the host API's worksharing (Workset, WorksetPreview, WorksetTable, FilteredWorksetCollector,
' WorksharingUtils, WorksharingTooltipInfo, RelinquishOptions, SynchronizeWithCentralOptions,
' TransactWithCentralOptions, Document.SynchronizeWithCentral), written from the plug-in's calls.
' A document is workshared only when its model file says so (Document line: x.workshared:b=1). Its worksets are
' kept in the Document line's bag: workset.<id> (s: the name), workset.<id>.owner (s), workset.<id>.closed (b);
' all are user worksets. An element's owner, creator and last editor are in its bag: owner, creator,
' lastchangedby (s); an element without an owner of its own belongs to the owner of its workset.
' Synchronizing writes the document to its central model file; there is no lock and no merge.
Namespace Autodesk.Revit.DB

    Partial Public Class WorksetPreview
        Friend ReadOnly Doc As Document
        Friend ReadOnly IdValue As Integer

        Friend Sub New(doc As Document, id As Integer)
            Me.Doc = doc
            IdValue = id
        End Sub

        Public ReadOnly Property Id As WorksetId
            Get
                Return New WorksetId(IdValue)
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return TryCast(Doc.GetProp("workset." & IdValue), String)
            End Get
        End Property
    End Class

    Partial Public Class Workset
        Friend Sub New(doc As Document, id As Integer)
            MyBase.New(doc, id)
        End Sub

        Public ReadOnly Property Owner As String
            Get
                Return If(TryCast(Doc.GetProp("workset." & IdValue & ".owner"), String), "")
            End Get
        End Property

        Public ReadOnly Property Kind As WorksetKind
            Get
                ' The Kind is fixed here. In Revit, a workshared document also holds family, view
                ' and standard worksets, whose Kind is not UserWorkset.
                Return WorksetKind.UserWorkset
            End Get
        End Property

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return Not TypeOf Doc.GetProp("workset." & IdValue & ".closed") Is Boolean OrElse Not CBool(Doc.GetProp("workset." & IdValue & ".closed"))
            End Get
        End Property

        Public Shared Function Create(document As Document, name As String) As Workset
            ' Only the workshared check is made here, so a name that another workset already uses
            ' is accepted. Revit's Workset.Create rejects a name that is not unique.
            If Not document.IsWorkshared Then Throw New InvalidOperationException("The document is not workshared.")
            Dim ids = document.WorksetIds()
            Dim id = If(ids.Count = 0, 1, ids.Max() + 1)
            document.SetProp("workset." & id, name)
            Return New Workset(document, id)
        End Function
    End Class

    Partial Public Class WorksetTable
        Private ReadOnly doc As Document

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        ' Nothing for an id that names no workset.
        Public Function GetWorkset(id As WorksetId) As Workset
            Return If(doc.WorksetIds().Contains(id.IntegerValue), New Workset(doc, id.IntegerValue), Nothing)
        End Function
    End Class

    Partial Public Class FilteredWorksetCollector
        Implements IEnumerable(Of Workset)
        Private ReadOnly doc As Document

        Public Sub New(document As Document)
            doc = document
        End Sub

        ' Every workset here is a user workset.
        Public Function OfKind(kind As WorksetKind) As FilteredWorksetCollector
            ' The kind argument is ignored and the same unfiltered collector comes back. In Revit,
            ' OfKind narrows the collection to worksets of that kind.
            Return Me
        End Function

        Public Function ToWorksetIds() As ICollection(Of WorksetId)
            Return doc.WorksetIds().Select(Function(i) New WorksetId(i)).ToList()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Workset) Implements IEnumerable(Of Workset).GetEnumerator
            Return doc.WorksetIds().Select(Function(i) New Workset(doc, i)).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Partial Public Class Document
        Public Function GetWorksetTable() As WorksetTable
            Return New WorksetTable(Me)
        End Function

        ' The ids of the worksets in the bag, in order.
        Friend Function WorksetIds() As List(Of Integer)
            Dim ids As New List(Of Integer)
            For Each k In Bag.Keys
                Dim n As Integer
                If k.StartsWith("workset.") AndAlso Integer.TryParse(k.Substring(8), NumberStyles.None, CultureInfo.InvariantCulture, n) Then ids.Add(n)
            Next
            ids.Sort()
            Return ids
        End Function

        ' The central file has everything when it was not written after this local file.
        Public Function HasAllChangesFromCentral() As Boolean
            Dim central = CentralFile
            If central = PathNameValue OrElse Not IO.File.Exists(central) OrElse Not IO.File.Exists(PathNameValue) Then Return True
            Return IO.File.GetLastWriteTimeUtc(central) <= IO.File.GetLastWriteTimeUtc(PathNameValue)
        End Function

        ''' <summary>
        ''' Nothing here reads the Comment and Compact options of syncOptions. Revit keeps the
        ''' comment with the central model's history and compacts the central file when Compact is
        ''' set.
        ''' </summary>
        Public Sub SynchronizeWithCentral(transactOptions As TransactWithCentralOptions, syncOptions As SynchronizeWithCentralOptions)
            If Not IsWorkshared Then Throw New InvalidOperationException("The document is not workshared.")
            Application.Raise("DocumentSynchronizingWithCentral", Application, New Events.DocumentSynchronizingWithCentralEventArgs())
            If syncOptions.SaveLocalBefore AndAlso PathNameValue <> "" Then Save()
            If syncOptions.Relinquish IsNot Nothing Then WorksharingUtils.RelinquishOwnership(Me, syncOptions.Relinquish, transactOptions)
            Dim central = CentralFile, wasCentral = GetProp("central"), localOf = GetProp("centralpath")
            SetProp("central", True)
            SetProp("centralpath", Nothing)
            Try
                ModelFile.Write(Me, central)
            Finally
                SetProp("central", wasCentral)
                SetProp("centralpath", localOf)
            End Try
            If syncOptions.SaveLocalAfter AndAlso PathNameValue <> "" AndAlso PathNameValue <> central Then Save()
            Application.Raise("DocumentSynchronizedWithCentral", Application, New Events.DocumentSynchronizedWithCentralEventArgs(Me))
        End Sub
    End Class

    Partial Public Class RelinquishOptions
        ''' <summary>
        ''' Only the constructor sets this here. Revit's RelinquishOptions also has settable
        ''' CheckedOutElements, StandardWorksets, FamilyWorksets and ViewWorksets. In this stub,
        ''' whether elements are given up depends only on the constructor's argument, and only user
        ''' worksets can be chosen afterwards.
        ''' </summary>
        Friend ReadOnly Everything As Boolean
        Public Property UserWorksets As Boolean

        Public Sub New(relinquishEverything As Boolean)
            Everything = relinquishEverything
            UserWorksets = relinquishEverything
        End Sub
    End Class

    Partial Public Class SynchronizeWithCentralOptions
        Public Property Comment As String = ""
        Public Property Compact As Boolean
        Public Property SaveLocalBefore As Boolean = True
        Public Property SaveLocalAfter As Boolean = True
        Friend Relinquish As RelinquishOptions

        Public Sub SetRelinquishOptions(options As RelinquishOptions)
            Relinquish = options
        End Sub
    End Class

    Partial Public Class TransactWithCentralOptions
        ' The central model is never locked here, so the callback is never asked.
        Public Sub SetLockCallback(lockCallback As ICentralLockedCallback)
        End Sub
    End Class

    Partial Public Class WorksharingTooltipInfo
        Public ReadOnly Property Owner As String
        Public ReadOnly Property Creator As String
        Public ReadOnly Property LastChangedBy As String

        Friend Sub New(e As Element)
            Owner = WorksharingUtils.OwnerOf(e)
            Creator = e.GetProp(Of String)("creator", "")
            LastChangedBy = e.GetProp(Of String)("lastchangedby", "")
        End Sub
    End Class

    Partial Public NotInheritable Class WorksharingUtils
        Friend Shared Function OwnerOf(e As Element) As String
            Dim own = e.GetProp(Of String)("owner", "")
            If own <> "" Then Return own
            Dim ws = e.Doc.GetWorksetTable().GetWorkset(e.WorksetId)
            Return If(ws Is Nothing, "", ws.Owner)
        End Function

        Public Shared Function GetCheckoutStatus(document As Document, elementId As ElementId) As CheckoutStatus
            Dim own = OwnerOf(document.GetElement(elementId))
            If own = "" Then Return CheckoutStatus.NotOwned
            Return If(own = document.Application.Username, CheckoutStatus.OwnedByCurrentUser, CheckoutStatus.OwnedByOtherUser)
        End Function

        Public Shared Function GetWorksharingTooltipInfo(document As Document, elementId As ElementId) As WorksharingTooltipInfo
            Return New WorksharingTooltipInfo(document.GetElement(elementId))
        End Function

        ' The worksets of a closed model file.
        Public Shared Function GetUserWorksetInfo(path As ModelPath) As IList(Of WorksetPreview)
            Dim header = Document.ReadHeader(path.Text)
            Return header.WorksetIds().Select(Function(i) New WorksetPreview(header, i)).ToList()
        End Function

        ' Gives up what the current user owns: the worksets, and with everything also the elements.
        Public Shared Sub RelinquishOwnership(document As Document, options As RelinquishOptions, transactOptions As TransactWithCentralOptions)
            ' transactOptions is ignored, and ownership is cleared only in this document, with
            ' nothing written to the central file. Revit gives ownership back through the central
            ' model.
            Dim user = document.Application.Username
            If options.UserWorksets Then
                For Each i In document.WorksetIds()
                    If TryCast(document.GetProp("workset." & i & ".owner"), String) = user Then document.SetProp("workset." & i & ".owner", Nothing)
                Next
            End If
            If options.Everything Then
                For Each e In document.Elements
                    If e.GetProp(Of String)("owner", "") = user Then e.SetProp("owner", Nothing)
                Next
            End If
        End Sub
    End Class

End Namespace
