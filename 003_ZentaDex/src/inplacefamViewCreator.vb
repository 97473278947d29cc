Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

<Transaction(TransactionMode.Manual)> <Regeneration(RegenerationOption.Manual)> <Journaling(JournalingMode.UsingCommandData)>
Public Class inplacefamViewCreator
    Implements IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared app As Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim app As Application = commandData.Application.Application 'Get Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document 'Get Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)

        timedLicenseCheck.regularCheckLicense()
        main()

        Utils.transStop(True, False, False)
        Return Result.Succeeded
    End Function

    Public Shared Sub main()

        ' The original active view is captured before the check view is opened, and its
        ' document is used to collect the family instances.
        Dim orgview As View = setActiveView(Nothing, Nothing)
        Dim theFamInstances = Utils.getAllFamilyInstances(orgview.Document, Nothing, Nothing, Nothing) ' get all the family instances, and put them into the instances list



        Dim vv As String = "InPlaceFamilies-Check"
        Dim view3dX As View3D = Nothing

        'create new 3d view or use existing
        If Not chkViewExists_Delete(vv, False, view3dX, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) Then
            'check if the 3d view exists, if not create it
            transStart("Create View", False)
            view3dX = Utils.create3d(MYactiveDoc.doc)
            view3dX.Name = vv
            transStop(True, False, False)
        End If

        Dim mCount As Integer = 0
        'create a view and make all the objects in the view not be able to be hidden, as excludng them would hide every thing else when the view is isolated
        If view3dX IsNot Nothing Then
            openView(view3dX.Id, Nothing, "", False)
            transStart("Isolate InplaceFamilies", False)
            ' Detaches any view template from a reused view so its settings do not carry over.
            view3dX.ViewTemplateId = ElementId.InvalidElementId

            Dim hideids As New List(Of ElementId)
            For Each oid In Utils.getAllElementIDS(Nothing, True)

                ' Tested against the check view, where the batch hide below is applied.
                If canbehidden(oid, view3dX) Then
                    hideids.Add(oid)
                End If

            Next
            ' If the batch hide throws, each element is hidden on its own and failures are
            ' skipped, so one element does not stop the rest.
            Try
                view3dX.HideElements(hideids)

            Catch ex As Exception
                For Each eid As ElementId In hideids
                    Try
                        view3dX.HideElements(eid.myIDtoIDList)
                    Catch
                    End Try
                Next
            End Try

            ' Only in-place instances are unhidden and counted; a zero count also covers the case
            ' where no view was obtained.
            For Each fi As FamilyInstance In theFamInstances
                If fi.Symbol.Family.IsInPlace Then
                    view3dX.UnhideElements(fi.Id.myIDtoIDList)
                    mCount = mCount + 1
                End If
            Next
            view3dX.myRevealAllCats(True)

            transStop(True, False, False)
        End If

        If mCount = 0 Then
            MsgBox("No InPlace family instances were found")
            Return
        End If

        MsgBox("Found " & mCount & " InPlace Families")

    End Sub
    Public Shared Function canbehidden(eid As ElementId, av As View)
        Dim elem As Element = eid.myGetElement(Nothing)
        If elem.CanBeHidden(av) = True Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
