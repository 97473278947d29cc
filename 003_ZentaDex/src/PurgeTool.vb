Imports Autodesk.Revit.DB

''' <summary>
''' Finds what a document can purge through the performance adviser rule that lists unused families
''' and types, named by its rule guid.
''' </summary>
Public Class PurgeTool
    Public Const PurgeRuleGuid As String = "e8c63650-70b7-435a-9010-ec97660c1bda"

    ''' <summary>
    ''' ruleId is left Nothing when the adviser holds no rule of that guid.
    ''' </summary>
    Public Shared Sub GetPerformanceAdvisorRuleId(ByVal guidStr As String, ByRef ruleId As PerformanceAdviserRuleId)
        Dim g As New Guid(guidStr)
        For Each rid As PerformanceAdviserRuleId In PerformanceAdviser.GetPerformanceAdviser().GetAllRuleIds()
            If rid.Guid = g Then
                ruleId = rid
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' purgeableElementIds is left Nothing when the rule is missing or reports nothing.
    ''' </summary>
    Public Shared Sub GetPurgeableElements(ByVal doc As Document, ByRef purgeableElementIds As ICollection(Of ElementId))
        Dim ruleId As PerformanceAdviserRuleId = Nothing
        GetPerformanceAdvisorRuleId(PurgeRuleGuid, ruleId)
        If ruleId Is Nothing Then Exit Sub
        Dim msgs As IList(Of FailureMessage) = PerformanceAdviser.GetPerformanceAdviser().ExecuteRules(doc, New List(Of PerformanceAdviserRuleId) From {ruleId})
        If msgs.Count > 0 Then purgeableElementIds = msgs(0).GetFailingElements()
    End Sub
End Class
