' Plain stand-in for the host's failures (Autodesk.Revit.DB), written from the plug-in's calls. Failure
' definitions are kept for the session. Document.PostFailure holds a message until the transaction ends: a
' commit raises FailuresProcessing over the messages (its FailuresAccessor deletes or resolves them) and
' what is left becomes the document's warnings (GetWarnings, kept in memory, not in the model file), unless an
' error is left, which undoes the transaction as the host does; a rollback drops them. Outside a transaction a posted message becomes a warning at once.
' The performance adviser holds one rule, the host's unused families and types (the plug-in adds none).
Namespace Autodesk.Revit.ApplicationServices
    Partial Public Class ControlledApplication
        Public Shared Function GetFailureDefinitionRegistry() As DB.FailureDefinitionRegistry
            Return DB.FailureDefinitionRegistry.Session
        End Function
    End Class
End Namespace

Namespace Autodesk.Revit.DB

    Partial Public Class FailureDefinitionId
        Public Shared Operator =(a As FailureDefinitionId, b As FailureDefinitionId) As Boolean
            Return If(a Is Nothing OrElse b Is Nothing, a Is b, a.Guid = b.Guid)
        End Operator

        Public Shared Operator <>(a As FailureDefinitionId, b As FailureDefinitionId) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is FailureDefinitionId AndAlso Me = DirectCast(obj, FailureDefinitionId)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Guid.GetHashCode()
        End Function
    End Class

    Partial Public Class FailureDefinition
        Friend ReadOnly Id As FailureDefinitionId
        Friend ReadOnly Severity As FailureSeverity
        Friend ReadOnly Description As String

        Private Sub New(id As FailureDefinitionId, severity As FailureSeverity, description As String)
            Me.Id = id
            Me.Severity = severity
            Me.Description = description
        End Sub

        Public Shared Function CreateFailureDefinition(id As FailureDefinitionId, severity As FailureSeverity, messageString As String) As FailureDefinition
            Dim d As New FailureDefinition(id, severity, messageString)
            FailureDefinitionRegistry.Session.Definitions(id) = d
            Return d
        End Function
    End Class

    Public Class FailureDefinitionRegistry
        Friend Shared ReadOnly Session As New FailureDefinitionRegistry()
        Friend ReadOnly Definitions As New Dictionary(Of FailureDefinitionId, FailureDefinition)

        Private Sub New()
        End Sub

        Public Function FindFailureDefinition(id As FailureDefinitionId) As FailureDefinition
            Dim d As FailureDefinition = Nothing
            Definitions.TryGetValue(id, d)
            Return d
        End Function
    End Class

    Partial Public Class FailureMessage
        Private ReadOnly id As FailureDefinitionId
        Private ReadOnly failing As New List(Of ElementId)

        Public Sub New(id As FailureDefinitionId)
            Me.id = id
        End Sub

        Public Function GetFailureDefinitionId() As FailureDefinitionId
            Return id
        End Function

        Public Function SetFailingElement(id As ElementId) As FailureMessage
            failing.Clear()
            failing.Add(id)
            Return Me
        End Function

        Public Function SetFailingElements(ids As ICollection(Of ElementId)) As FailureMessage
            failing.Clear()
            failing.AddRange(ids)
            Return Me
        End Function

        Public Function GetFailingElements() As ICollection(Of ElementId)
            Return New List(Of ElementId)(failing)
        End Function

        Friend Function IsError() As Boolean
            Dim d = FailureDefinitionRegistry.Session.FindFailureDefinition(id)
            Return d IsNot Nothing AndAlso d.Severity = FailureSeverity.Error
        End Function

        ' The text of its definition.
        Public Function GetDescriptionText() As String
            Dim d = FailureDefinitionRegistry.Session.FindFailureDefinition(id)
            Return If(d Is Nothing, "", d.Description)
        End Function
    End Class

    Partial Public Class FailureMessageAccessor
        Friend ReadOnly Message As FailureMessage

        Friend Sub New(message As FailureMessage)
            Me.Message = message
        End Sub

        Public Function GetFailureDefinitionId() As FailureDefinitionId
            Return Message.GetFailureDefinitionId()
        End Function
    End Class

    ' The failures posted in a transaction that is ending; removing one here keeps it from the warnings.
    Partial Public Class FailuresAccessor
        Private ReadOnly pending As List(Of FailureMessage)

        Friend Sub New(pending As List(Of FailureMessage))
            Me.pending = pending
        End Sub

        Public Function GetFailureMessages() As IList(Of FailureMessageAccessor)
            Return pending.Select(Function(m) New FailureMessageAccessor(m)).ToList()
        End Function

        ' Errors stay: they undo the transaction unless resolved.
        Public Sub DeleteAllWarnings()
            pending.RemoveAll(Function(m) Not m.IsError)
        End Sub

        Public Sub DeleteWarning(failure As FailureMessageAccessor)
            pending.Remove(failure.Message)
        End Sub

        Public Sub ResolveFailures(failures As IList(Of FailureMessageAccessor))
            For Each f In failures
                pending.Remove(f.Message)
            Next
        End Sub
    End Class

    Partial Public Class Document
        Friend ReadOnly PendingFailures As New List(Of FailureMessage)
        Friend ReadOnly Warnings As New List(Of FailureMessage)

        Public Sub PostFailure(failure As FailureMessage)
            If IsModifiable Then PendingFailures.Add(failure) Else Warnings.Add(failure)
        End Sub

        Public Function GetWarnings() As IList(Of FailureMessage)
            Return New List(Of FailureMessage)(Warnings)
        End Function

        ' Called by a Transaction as it commits (updaters, then failures) or rolls back. False when an error is
        ' left, so that the transaction is undone.
        Friend Function EndTransaction(start As Snapshot, committed As Boolean) As Boolean
            If committed Then
                UpdaterRegistry.Run(Me, start)
                If PendingFailures.Count > 0 Then
                    Application.Raise("FailuresProcessing", Application, New Events.FailuresProcessingEventArgs(New FailuresAccessor(PendingFailures)))
                    If PendingFailures.Any(Function(f) f.IsError()) Then committed = False Else Warnings.AddRange(PendingFailures)
                End If
            End If
            PendingFailures.Clear()
            Return committed
        End Function
    End Class

    Partial Public Class PerformanceAdviserRuleId
        Public ReadOnly Property Guid As Guid

        Public Sub New(guid As Guid)
            Me.Guid = guid
        End Sub
    End Class

    Partial Public Class PerformanceAdviser
        Private Shared ReadOnly session As New PerformanceAdviser()
        Private ReadOnly posted As New List(Of FailureMessage)

        Private Sub New()
        End Sub

        Public Shared Function GetPerformanceAdviser() As PerformanceAdviser
            Return session
        End Function

        ' The one rule the plug-in names (by its guid, PurgeTool): the types that no element uses, which a purge deletes.
        Private Shared ReadOnly Unused As New PerformanceAdviserRuleId(New Guid("e8c63650-70b7-435a-9010-ec97660c1bda"))

        Public Function GetAllRuleIds() As IList(Of PerformanceAdviserRuleId)
            Return New List(Of PerformanceAdviserRuleId) From {Unused}
        End Function

        Public Function GetRuleName(id As PerformanceAdviserRuleId) As String
            Return If(id.Guid = Unused.Guid, "Project contains unused families and types", "")
        End Function

        ' Runs the given rules and returns what they flag, then the warnings posted since the last run.
        Public Function ExecuteRules(document As Document, rules As IList(Of PerformanceAdviserRuleId)) As IList(Of FailureMessage)
            Dim result As New List(Of FailureMessage)
            If rules.Any(Function(r) r.Guid = Unused.Guid) Then
                Dim used = New HashSet(Of ElementId)(document.Elements.Select(Function(e) e.GetTypeId()))
                ' A system family's type (not a family's symbol or a group's type) stays as the last of its kind (class, category,
                ' family, view family): the lowest id where none is used. A family none of whose types is placed goes with them.
                Dim kind As Func(Of ElementType, String) = Function(t) t.GetType().Name & "|" & t.CategoryId?.IntegerValue & "|" & t.FamilyName & "|" & t.GetProp(Of String)("viewfamily", "")
                Dim types = document.Elements.OfType(Of ElementType)().ToList()
                Dim last = New HashSet(Of ElementId)(types.Where(Function(t) Not TypeOf t Is FamilySymbol AndAlso Not TypeOf t Is GroupType).GroupBy(kind).
                    Where(Function(g) Not g.Any(Function(t) used.Contains(t.Id))).Select(Function(g) g.OrderBy(Function(t) t.Id.IntegerValue).First().Id))
                Dim ids = types.Where(Function(t) Not used.Contains(t.Id) AndAlso Not last.Contains(t.Id)).Select(Function(t) t.Id).ToList()
                ids.AddRange(document.Elements.OfType(Of Family)().Where(Function(f) Not f.GetFamilySymbolIds().Any(AddressOf used.Contains)).Select(Function(f) f.Id))
                If ids.Count > 0 Then result.Add(New FailureMessage(New FailureDefinitionId(Unused.Guid)).SetFailingElements(ids))
            End If
            result.AddRange(posted)
            posted.Clear()
            Return result
        End Function

        Public Sub PostWarning(warning As FailureMessage)
            posted.Add(warning)
        End Sub
    End Class

End Namespace
