' Two Revit external commands share one start-up sequence: each calls myDocInit on the command
' data to fill the shared document state, then runs the license check before doing its work.
' RemoveRevisionMarker lets the user pick elements and blanks the two revision-tracking parameters
' named by revisionMonitor on each of them. showtriggersupdaters passes the text built by
' getTriggers to advancedErrorlogbox under the title "Updaters".
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.Attributes

<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class RemoveRevisionMarker
    Implements IExternalCommand
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Return revClearElements()
    End Function
    ''' <summary>
    ''' Returns Result.Cancelled when the user escapes the pick. A null or empty pick returns
    ''' Result.Succeeded without opening a transaction.
    ''' </summary>
    Private Function revClearElements()
        Dim picked As IList(Of Reference) = Nothing
        Try
            picked = MYactiveUIDoc.uidoc.Selection.PickObjects(ObjectType.Element, "Please pick elements to have Revised_ZentaDex cleared. ")
        Catch ex As Autodesk.Revit.Exceptions.OperationCanceledException
            Return Result.Cancelled
        End Try
        If picked IsNot Nothing AndAlso picked.Count > 0 Then
            ' One transaction wraps the writes for every picked element, so the clearing appears
            ' as a single undo step.
            transStart("Clear Revisions")
            For Each r In picked
                Dim e = MYactiveDoc.doc.GetElement(r.ElementId)
                ' An empty string is written to both parameters, which clears the revision marker
                ' and who made it.
                GetSetParVal(e, revisionMonitor.parRevised, "")
                GetSetParVal(e, revisionMonitor.parRevisedBy, "")
            Next
            transStop(True)
        End If
        Return Result.Succeeded
    End Function
End Class
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class showtriggersupdaters
    Implements IExternalCommand
    ''' <summary>
    ''' These shared fields are overwritten on every Execute; doc is read from the active UI
    ''' document after myDocInit has run.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared doc As Document
    Public Shared commandData As ExternalCommandData
    Public Shared uiapp As UIApplication
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        uiapp = commandData.Application
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        doc = mdoc.Document
        advancedErrorlogbox(getTriggers(), "Updaters")
        transStop(True, False)
    End Function
End Class
