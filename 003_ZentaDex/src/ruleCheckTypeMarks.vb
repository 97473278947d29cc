' A Performance Adviser rule that collects element types with an empty Type Mark and posts one
' warning that names them. Revit calls InitCheck to reset the failed list, then
' ExecuteElementCheck for each element that passes the type filter, then FinalizeCheck to post the
' warning. m_FailedID carries results between these calls, so InitCheck must run first.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports ZentaDex.Utils

<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class ruleCheckTypeMarks
    Implements IPerformanceAdviserRule


    Private m_warning As FailureDefinition
    Private m_warningID As FailureDefinitionId
    Private m_FailedID As List(Of ElementId)
    Private m_AllIDs As List(Of ElementId)
    Public id As PerformanceAdviserRuleId = New PerformanceAdviserRuleId(New Guid("C00CEF6D-2C4B-402C-9AED-160DFA1785BE"))

    Public Sub New()
        m_warningID = New FailureDefinitionId(New Guid("AACC9C09-7956-4B36-9D27-FF8A64544C31"))
        ' The failure definition is created in the constructor, and FinalizeCheck posts its
        ' message under m_warningID.
        m_warning = FailureDefinition.CreateFailureDefinition(m_warningID, FailureSeverity.Warning, "Some items have no Type Marks")
    End Sub

    Public Sub InitCheck(document As Document) Implements IPerformanceAdviserRule.InitCheck
        If m_FailedID Is Nothing Then
            m_FailedID = New List(Of ElementId)()
        Else
            m_FailedID.Clear()
        End If
    End Sub
    Public Sub FinalizeCheck(document As Document) Implements IPerformanceAdviserRule.FinalizeCheck
        If m_FailedID.Count = 0 Then
            Debug.WriteLine("No items without Type Marks")
            Return
        End If
        Dim fm As New FailureMessage(m_warningID)
        fm.SetFailingElements(m_FailedID)

        ' The warning is posted inside a transaction that is started and committed here.
        Dim t As New Transaction(document, "Failing Type Marks")
        t.Start()
        PerformanceAdviser.GetPerformanceAdviser().PostWarning(fm)
        t.Commit()

        ' Cleared so the next run starts with an empty list.
        m_FailedID.Clear()
    End Sub
    ''' <summary>
    ''' The element argument is not used. Each call scans every item returned by
    ''' Utils.getAllElements, casts it to ElementType and rebuilds m_AllIDs. The Contains test stops
    ''' repeated calls from adding the same ID twice.
    ''' </summary>
    Public Sub ExecuteElementCheck(document As Document, element As Element) Implements IPerformanceAdviserRule.ExecuteElementCheck
        Dim etypes As List(Of Element) = Utils.getAllElements(document, False, True)
        m_AllIDs = New List(Of ElementId)
        For Each etype As ElementType In etypes
            Dim pSymbolMark As Parameter = etype.Parameter(BuiltInParameter.ALL_MODEL_TYPE_MARK)
            ' Types without the parameter go into neither list.
            If pSymbolMark Is Nothing Then Continue For '(This element does not support marks)
            m_AllIDs.Add(etype.Id)
            ' A mark made only of spaces counts as missing.
            If Not String.IsNullOrWhiteSpace(pSymbolMark.AsString) Then Continue For 'This element type has a mark
            If Not m_FailedID.Contains(etype.Id) Then m_FailedID.Add(etype.Id)
        Next
    End Sub
    Public Function WillCheckElements() As Boolean Implements IPerformanceAdviserRule.WillCheckElements
        Return True
    End Function
    Public Function GetElementFilter(document As Document) As ElementFilter Implements IPerformanceAdviserRule.GetElementFilter
        Return New ElementIsElementTypeFilter()
    End Function
    Public Function GetName() As String Implements IPerformanceAdviserRule.GetName
        Return "No Type Mark"
    End Function
    Public Function GetDescription() As String Implements IPerformanceAdviserRule.GetDescription
        Return "Rule to return all Element Types with no type mark"
    End Function
End Class
