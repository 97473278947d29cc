' Builds one 3D view per user workset, hiding every other user workset in it. Execute runs main
' for all user worksets, and main can also be given one workset to build only that workset's view.
' All views are created or reused and renamed inside one transaction. The summary is shown and
' views are opened only after that transaction is stopped.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)> _
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)> _
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)> _
Public Class worksetViewCreator
    Implements Autodesk.Revit.UI.IExternalCommand
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, _
                            ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute

        ' These locals shadow the shared fields of the same name, and only mdoc is stored for
        ' shared use.
        Dim app = commandData.Application.Application
        Dim doc = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument

        'these are the needed ZentaDex five lines
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()

        ' Called with no argument, main builds a view for every user workset and shows the summary
        ' and prompt.
        main()

        Utils.transStop(True, False, False)

        Return Result.Succeeded

    End Function

    ''' <summary>
    ''' When wsIn is given, the work narrows to that one workset and its view opens without asking.
    ''' </summary>
    Public Shared Sub main(Optional wsIn As Workset = Nothing)
        Dim ws As List(Of Workset) = MYactiveDoc.doc.myGetWorksets(WorksetKind.UserWorkset)

        Dim oneWsOnly As Boolean = False

        ' This return happens before any transaction is started, so nothing needs stopping.
        If ws Is Nothing OrElse ws.Count = 0 Then
            MsgBox("No User defined worksets. Nothing to do.")
            Return
        End If
        ' The full list is copied before ws may be replaced, so the hiding loop still covers every
        ' user workset in single-workset mode.
        Dim wsAll As List(Of Workset) = New List(Of Workset)(ws)
        If wsIn IsNot Nothing Then
            ws.Clear()
            ws.Add(wsIn)
            oneWsOnly = True
        End If


        Utils.transStart("Workset Isolator", False)

        Dim niceout As String = ""
        Dim vwsNew As List(Of View) = New List(Of View)

        For Each wset In ws
            ' The view name comes from the workset name; for example, a workset named Walls gives
            ' Workset-Walls.
            Dim vwName = "Workset-" & wset.Name
            Dim vw As View3D = Nothing
            ' When the check returns False a new 3D view is created; otherwise vw is used as the
            ' check left it.
            If Utils.chkViewExists_Delete(vwName, False, vw, ViewType.Undefined, Nothing, False, Nothing, Nothing, Nothing) = False Then
                vw = Utils.create3d(MYactiveDoc.doc)
            End If
            vw.Name = vwName

            If vw IsNot Nothing Then
                ' Clearing the template lets the workset visibility set below apply to the view
                ' itself.
                vw.ViewTemplateId = ElementId.InvalidElementId

                For Each wset2 In wsAll
                    ' Ids are compared as integers, and this view's own workset is skipped and
                    ' keeps its existing visibility. Example: with worksets A, B and C, the view
                    ' for B hides A and C.
                    If wset2.Id.IntegerValue.Equals(wset.Id.IntegerValue) = False Then
                        vw.SetWorksetVisibility(wset2.Id, WorksetVisibility.Hidden)
                    End If
                Next
                ' Each entry is wrapped in braces, matching the { and } delimiters passed to the
                ' summary box.
                niceout = niceout & "Created{" & vwName & "}"
                vwsNew.Add(vw)
            Else
                niceout = niceout & "Failed to create view{" & vwName & "}"
            End If

        Next

        ' The transaction is stopped before any view is opened.
        Utils.transStop(True, False, False)

        ' In single-workset mode the summary and prompt are skipped and the new view opens
        ' directly.
        If oneWsOnly = False Then
            Utils.advancedErrorlogbox(niceout, "Workset Isolator Views Created", "OK", "{", "}", "Result{Name", False, "WORKSET ISOLATOR", False, 1, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)

            ' The prompt appears only if at least one view was added.
            If vwsNew.Count > 0 AndAlso MsgBoxResult.Yes = MsgBox("Open the isolated workset views?", MsgBoxStyle.YesNo) Then
                For Each elem In vwsNew
                    Dim tslv = ""

                    Utils.openView(elem.Id, Nothing, tslv, False)
                Next
            End If
        Else
            For Each elem In vwsNew
                Dim tslv = ""

                Utils.openView(elem.Id, Nothing, tslv, False)
            Next
        End If

    End Sub

End Class
