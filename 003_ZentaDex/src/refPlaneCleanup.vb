' Deletes reference planes that have no custom name and whose removal affects nothing else,
' testing each one with a trial deletion. The command collects candidates by name and registers a
' temporary dynamic updater that watches every element except wall sweeps. It then deletes each
' candidate in its own transaction inside a transaction group. The updater reports back through
' the shared changeHappened flag. Any reported modification, or a deletion that removes more than
' the plane itself, rolls the group back so the plane stays. Kept and deleted totals are shown at
' the end.
#Region "Namespaces"
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Media.Media3D
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.ApplicationServices
Imports System.Windows.Documents
#End Region 'Namespaces

<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class refPlaneCleanup
    Implements IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    ''' <summary>
    ''' Set by refPlaneDeleterUpdater.Execute during a commit and read right after each trial
    ''' deletion; it is shared because the updater holds no reference to this command.
    ''' </summary>
    Public Shared changeHappened As Boolean = False

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim app As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        regularCheckLicense()
        cleanup()
        transStop()
        Return Nothing
    End Function
    Sub cleanup()

        Dim thisForm As New CleanupForm
        ' Only a Yes answer runs the cleanup; No and Cancel both leave the model untouched.
        If MsgBox("Delete all unnamed and non hosting reference planes?", MsgBoxStyle.YesNoCancel) = vbYes Then

            Dim lstRef As List(Of Element) = (New FilteredElementCollector(MYactiveDoc.doc).OfClass(GetType(ReferencePlane)).ToElements)
            Dim deletedCount As Integer = 0
            Dim keptCount As Integer = 0
            Dim lstOfUnNamed As New List(Of ElementId)
            For Each specialPlane As ReferencePlane In lstRef
                ' A plane is a candidate when its name is empty or still "Reference Plane"; any
                ' other name counts it as kept straight away.
                If specialPlane.Name <> "" And specialPlane.Name <> "Reference Plane" Then
                    keptCount += 1
                    Continue For
                End If
                lstOfUnNamed.Add(specialPlane.Id)
            Next
            Dim rpu As refPlaneDeleterUpdater

            transStart("RefPlaneDelete")
            rpu = New refPlaneDeleterUpdater(MYactiveApp.app.ActiveAddInId)
            ' Passing True inverts the class filter, so the trigger fires on changes to any
            ' element that is not a wall sweep.
            Dim elementFilter As ElementFilter = New ElementClassFilter(GetType(Autodesk.Revit.DB.WallSweep), True)
            Try
                ' A registration failure is only reported, and an AddTrigger failure below is
                ' ignored, so the deletion loop still runs even if the updater never fires.
                UpdaterRegistry.RegisterUpdater(rpu, True)
            Catch ex As Exception
                MsgBox(ex.Message & ex.StackTrace)
            End Try
            Try
                UpdaterRegistry.AddTrigger(rpu.GetUpdaterId, elementFilter, Element.GetChangeTypeAny())
            Catch ex As Exception
            End Try
            transStop()

            For Each refPlaneID As ElementId In lstOfUnNamed
                Dim refP As ReferencePlane = MYactiveDoc.doc.GetElement(refPlaneID)
                ' Re-reads the plane by id and repeats the name test before deleting it.
                If refP.Name <> "" And refP.Name <> "Reference Plane" Then
                    keptCount = keptCount + 1
                    Continue For
                End If

                Dim trg As TransactionGroup = New TransactionGroup(MYactiveDoc.doc, "Delete Reference Plane")
                trg.Start()
                Dim t As New Transaction(MYactiveDoc.doc, "RefDel")
                t.Start()
                ' Reset for each plane so a flag left over from the previous trial cannot decide
                ' this one.
                changeHappened = False
                Try
                    Dim removeable As ICollection(Of ElementId) = MYactiveDoc.doc.Delete(refP.Id)
                    ' Delete returns the ids of everything it removed; a null result or a
                    ' modification reported by the updater means the plane is in use, so both
                    ' levels are rolled back.
                    If removeable Is Nothing Or changeHappened Then
                        t.RollBack()
                        trg.RollBack()
                        keptCount = 1 + keptCount
                    ElseIf removeable.Count > 1 Then
                        t.RollBack()
                        trg.RollBack()
                        keptCount += 1
                    Else
                        ' Updaters run while the transaction commits, so the flag is checked again
                        ' afterwards, and rolling back the group undoes the already committed
                        ' deletion.
                        t.Commit()
                        If changeHappened = True Then
                            trg.RollBack()
                            keptCount = keptCount + 1
                        Else
                            trg.Commit()
                            deletedCount = deletedCount + 1
                        End If
                    End If
                Catch ex As Exception
                    ' Any exception counts the plane as kept and ends whichever of the transaction
                    ' and the group is still open.
                    keptCount = keptCount + 1
                    If Not t.HasEnded Then
                        t.RollBack()
                    End If
                    If Not trg.HasEnded Then
                        trg.RollBack()
                    End If
                End Try
            Next
            ' Removes the updater so it stops firing after the command finishes.
            UpdaterRegistry.UnregisterUpdater(rpu.GetUpdaterId)
            MsgBox("Reference Planes" & vbCrLf & " --    Kept: " & keptCount & vbCrLf & " -- Deleted: " & deletedCount)
        End If
    End Sub
End Class
<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class refPlaneDeleterUpdater
    Implements IUpdater

    ''' <summary>
    ''' Shared, so each new instance overwrites the ids for every instance; the fixed GUID gives the
    ''' same updater id on every run.
    ''' </summary>
    Private Shared m_appId As AddInId
    Private Shared m_updaterId As UpdaterId

    Public Sub New(ByVal id As AddInId)
        m_appId = id
        m_updaterId = New UpdaterId(m_appId, New Guid("FBFBF6B2-4C06-42d4-97C1-D1B4EB593EEE"))
    End Sub
    Public Sub Execute(ByVal data As UpdaterData) Implements IUpdater.Execute
        data.GetDocument()
        Dim deledIDS, modifiedIDs As ICollection(Of ElementId)
        modifiedIDs = data.GetModifiedElementIds
        deledIDS = data.GetDeletedElementIds
        ' Any modified element that passes the trigger filter sets the flag and an empty set
        ' clears it, so only the last call before the check counts.
        If modifiedIDs.Count > 0 Then
            refPlaneCleanup.changeHappened = True
        Else
            refPlaneCleanup.changeHappened = False
        End If
    End Sub

    Public Function GetAdditionalInformation() As String Implements IUpdater.GetAdditionalInformation
        Return "Ref Plane Deleter"
    End Function

    Public Function GetChangePriority() As ChangePriority Implements IUpdater.GetChangePriority
        Return Nothing
    End Function

    Public Function GetUpdaterId() As UpdaterId Implements IUpdater.GetUpdaterId
        Return m_updaterId
    End Function

    Public Function GetUpdaterName() As String Implements IUpdater.GetUpdaterName
        Return "ZentaDex Ref Plane Deleter"
    End Function
End Class
