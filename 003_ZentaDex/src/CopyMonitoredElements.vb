' Sorts the elements of the active view that can be hidden there into copy-monitoring and
' non-monitoring sets. It then temporarily hides the non-monitoring set and selects the monitoring
' one. Execute sets up the shared document state and checks the licence before main runs.
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
Public Class copyMonitoredElements
    Implements IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Application
    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
                                       ByRef message As String,
                                       ByVal elements As ElementSet
                                       ) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute

        Dim app As Application = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        ' Initializes the shared document state that setActiveView, getAllElements and the
        ' transaction helpers rely on.
        myDocInit(commandData)
        regularCheckLicense()
        main()
        transStop()
    End Function
    Private Sub main()
        Dim vv As View = setActiveView()
        Dim collElems As List(Of Element) = getAllElements(,, False)
        Dim collMonitored As New List(Of ElementId)
        Dim collNotMonitored As New List(Of ElementId)
        For Each elem In collElems
            ' Elements that cannot be hidden in this view are left out of both lists. An element
            ' counts as monitored if it monitors either a local element or a linked element.
            If elem.CanBeHidden(vv) Then
                Dim monitoredByLocal = elem.IsMonitoringLocalElement
                Dim monitoredByLink = elem.IsMonitoringLinkElement
                If Not monitoredByLocal AndAlso Not monitoredByLink Then
                    collNotMonitored.Add(elem.Id)
                Else
                    collMonitored.Add(elem.Id)
                End If
            End If
        Next
        ' When nothing is monitoring, the method returns before any transaction starts, so the
        ' view stays untouched.
        If collMonitored.Count = 0 Then
            MsgBox("No elements are copy monitoring in this view")
            Exit Sub
        End If

        transStart("Copy Monitored Elements")
        vv.EnableTemporaryViewPropertiesMode(ElementId.InvalidElementId)
        ' The hide is temporary, which leaves only the monitored elements visible without
        ' permanently changing the view's visibility settings.
        vv.HideElementsTemporary(collNotMonitored)
        transStop()
        selectElementSet(collMonitored)
        MsgBox("Selected " & collMonitored.Count & " copy monitored elements")
    End Sub


End Class
