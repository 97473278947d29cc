' Plain stand-in for the host's updaters (Autodesk.Revit.DB), written from the plug-in's calls: the registry
' keeps the registered updaters and their triggers (an element filter and a change type, for every document),
' and lists them. When a Transaction commits, each registered updater whose triggers match the changes made
' since the transaction started runs once, inside it: added elements are those not there at the start,
' deleted ones those gone, modified ones those whose saved line (see ModelFile.vb) differs; a geometry change
' is a modification of the location or the bounding box. Changes the updaters make do not trigger them again.
Namespace Autodesk.Revit.DB

    Partial Public Class AddInId
        Private ReadOnly guid As Guid
        Private ReadOnly name As String

        ' The host program makes one from the add-in's manifest (its AddInId and Name) and hands it to Application.ActiveAddInId.
        Public Sub New(guid As Guid, Optional name As String = "")
            Me.guid = guid
            Me.name = name
        End Sub

        Public Function GetGUID() As Guid
            Return guid
        End Function

        Public Function GetAddInName() As String
            Return name
        End Function
    End Class

    Partial Public Class UpdaterId
        Private ReadOnly addIn As AddInId
        Private ReadOnly guid As Guid

        Public Sub New(addInId As AddInId, guid As Guid)
            addIn = addInId
            Me.guid = guid
        End Sub

        Public Function GetGUID() As Guid
            Return guid
        End Function

        Public Function GetAddInId() As AddInId
            Return addIn
        End Function
    End Class

    ' Change types of triggers.
    Public Class ChangeType
        Friend ReadOnly Addition, Deletion, Modification, Geometry As Boolean

        Private Sub New(addition As Boolean, deletion As Boolean, modification As Boolean, geometry As Boolean)
            Me.Addition = addition
            Me.Deletion = deletion
            Me.Modification = modification
            Me.Geometry = geometry
        End Sub

        Friend Shared ReadOnly Any As New ChangeType(True, True, True, False)
        Friend Shared ReadOnly ElementAddition As New ChangeType(True, False, False, False)
        Friend Shared ReadOnly ElementDeletion As New ChangeType(False, True, False, False)
        Friend Shared ReadOnly GeometryChange As New ChangeType(False, False, False, True)
    End Class

    Partial Public Class Element
        Public Shared Function GetChangeTypeAny() As ChangeType
            Return ChangeType.Any
        End Function

        Public Shared Function GetChangeTypeElementAddition() As ChangeType
            Return ChangeType.ElementAddition
        End Function

        Public Shared Function GetChangeTypeElementDeletion() As ChangeType
            Return ChangeType.ElementDeletion
        End Function

        Public Shared Function GetChangeTypeGeometry() As ChangeType
            Return ChangeType.GeometryChange
        End Function
    End Class

    Partial Public Class UpdaterData
        Private ReadOnly doc As Document
        Friend ReadOnly Added, Deleted, Modified As New List(Of ElementId)

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Public Function GetDocument() As Document
            Return doc
        End Function

        Public Function GetAddedElementIds() As ICollection(Of ElementId)
            Return New List(Of ElementId)(Added)
        End Function

        Public Function GetDeletedElementIds() As ICollection(Of ElementId)
            Return New List(Of ElementId)(Deleted)
        End Function

        Public Function GetModifiedElementIds() As ICollection(Of ElementId)
            Return New List(Of ElementId)(Modified)
        End Function
    End Class

    Partial Public Class UpdaterInfo
        Public ReadOnly Property UpdaterName As String
        Public ReadOnly Property AdditionalInformation As String
        Public ReadOnly Property ApplicationName As String

        Friend Sub New(updater As IUpdater)
            UpdaterName = updater.GetUpdaterName()
            AdditionalInformation = updater.GetAdditionalInformation()
            Dim addIn = updater.GetUpdaterId().GetAddInId()
            ApplicationName = If(addIn Is Nothing, "", addIn.GetAddInName())
        End Sub
    End Class

    Partial Public NotInheritable Class UpdaterRegistry
        Private Class Registration
            Friend Updater As IUpdater
            Friend ReadOnly Triggers As New List(Of KeyValuePair(Of ElementFilter, ChangeType))
        End Class

        ' By the updater's GUID, in the order registered.
        Private Shared ReadOnly registered As New List(Of KeyValuePair(Of Guid, Registration))

        Private Shared Function Find(id As UpdaterId) As Registration
            Return registered.FirstOrDefault(Function(r) r.Key = id.GetGUID()).Value
        End Function

        Public Shared Sub RegisterUpdater(updater As IUpdater, isOptional As Boolean)
            UnregisterUpdater(updater.GetUpdaterId())
            registered.Add(New KeyValuePair(Of Guid, Registration)(updater.GetUpdaterId().GetGUID(), New Registration With {.Updater = updater}))
        End Sub

        Public Shared Function IsUpdaterRegistered(id As UpdaterId) As Boolean
            Return Find(id) IsNot Nothing
        End Function

        Public Shared Sub UnregisterUpdater(id As UpdaterId)
            registered.RemoveAll(Function(r) r.Key = id.GetGUID())
        End Sub

        Public Shared Sub AddTrigger(id As UpdaterId, filter As ElementFilter, change As ChangeType)
            Dim r = Find(id)
            If r Is Nothing Then Throw New Exceptions.InvalidOperationException("The updater is not registered.")
            r.Triggers.Add(New KeyValuePair(Of ElementFilter, ChangeType)(filter, change))
        End Sub

        Public Shared Sub RemoveAllTriggers(id As UpdaterId)
            Dim r = Find(id)
            If r IsNot Nothing Then r.Triggers.Clear()
        End Sub

        ' Triggers hold for every document here, so none belongs to one document alone.
        Public Shared Sub RemoveDocumentTriggers(id As UpdaterId, document As Document)
        End Sub

        Public Shared Function GetRegisteredUpdaterInfos() As IList(Of UpdaterInfo)
            Return registered.Select(Function(r) New UpdaterInfo(r.Value.Updater)).ToList()
        End Function

        ' Updaters are registered for every document.
        Public Shared Function GetRegisteredUpdaterInfos(document As Document) As IList(Of UpdaterInfo)
            Return GetRegisteredUpdaterInfos()
        End Function

        ' Runs the triggered updaters on the changes made to the document since the snapshot was taken.
        Friend Shared Sub Run(doc As Document, start As Document.Snapshot)
            If Not registered.Any(Function(r) r.Value.Triggers.Count > 0) Then Return
            Dim before = start.Lines.ToDictionary(Function(kv) kv.Key.IdValue.IntegerValue)
            Dim added, deleted, modified, moved As New List(Of Element)
            For Each e In doc.Elements
                Dim old As KeyValuePair(Of Element, String)
                If Not before.TryGetValue(e.IdValue.IntegerValue, old) Then
                    added.Add(e)
                Else
                    Dim line = ModelFile.ElementLine(e)
                    If line = old.Value Then Continue For
                    modified.Add(e)
                    If Geometry(line) <> Geometry(old.Value) Then moved.Add(e)
                End If
            Next
            deleted.AddRange(start.Lines.Select(Function(kv) kv.Key).Where(Function(e) doc.GetElement(e.IdValue) IsNot e))
            For Each r In registered.ToList()
                Dim data As New UpdaterData(doc)
                For Each t In r.Value.Triggers
                    If t.Value.Addition Then Collect(data.Added, added, t.Key)
                    If t.Value.Deletion Then Collect(data.Deleted, deleted, t.Key)
                    If t.Value.Modification Then Collect(data.Modified, modified, t.Key)
                    If t.Value.Geometry Then Collect(data.Modified, moved, t.Key)
                Next
                If data.Added.Count + data.Deleted.Count + data.Modified.Count > 0 Then r.Value.Updater.Execute(data)
            Next
        End Sub

        Private Shared Sub Collect(ids As List(Of ElementId), elements As List(Of Element), filter As ElementFilter)
            For Each e In elements
                If Not ids.Contains(e.IdValue) AndAlso filter.PassesFilter(e) Then ids.Add(e.IdValue)
            Next
        End Sub

        ' The location and bounding box fields of a saved line.
        Private Shared Function Geometry(line As String) As String
            Dim f = ModelFile.ParseFields(line.Split(ControlChars.Tab))
            Return String.Join(ControlChars.Tab, f.Where(Function(kv) kv.Key = "loc" OrElse kv.Key.StartsWith("x.bbm")).Select(Function(kv) kv.Key & "=" & kv.Value))
        End Function
    End Class

End Namespace
