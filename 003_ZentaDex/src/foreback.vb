' Revit command that sends import instances to the background or the foreground. Execute stores
' the Revit objects, sets up the shared document helpers, checks the licence and runs main. main
' shows foreBackForm and collects ImportInstance ids from the whole document or only the active
' view. It opens one transaction and flips IMPORT_BACKGROUND on each view-specific instance whose
' own workset and owner view's workset are editable. It builds a report in which "{" separates
' columns and "}" ends a row, then either commits the transaction or rolls it back, depending on
' the result of the log box.
#Region "Namespaces"
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Visual
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports MYUnitUtils
#End Region

''' <summary>
''' Manual transaction mode means the command opens and closes its own transaction, which main does
''' through Utils.transStart and transStop / transRollBack.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class foreback
    Implements IExternalCommand

    ''' <summary>
    ''' These shared fields are overwritten on every run of Execute.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument       'UIDocument

        Utils.myDocInit(commandData)

        timedLicenseCheck.regularCheckLicense()         'regular license check

        main()

        ' main has already committed or rolled back before this runs, including when the dialog
        ' was cancelled.
        Utils.transStop(True)

    End Function

    Sub main()

        Dim tsm As foreBackForm = New foreBackForm()

        ' Any result other than OK leaves the model untouched and opens no transaction.
        If tsm.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim ImportIDSet As List(Of ElementId) = New List(Of ElementId)

            Dim [Imports] As FilteredElementCollector

            If tsm.rbAll.Checked Then
                [Imports] = New FilteredElementCollector(MYactiveDoc.doc)
            Else
                [Imports] = New FilteredElementCollector(MYactiveDoc.doc, MYactiveDoc.doc.ActiveView.Id)
            End If

            Dim thisfilter As ElementClassFilter = New ElementClassFilter(GetType(ImportInstance))
            ImportIDSet = [Imports].WherePasses(thisfilter).ToElementIds

            ' An empty result only warns; the transaction is still started and the log box still
            ' shows the header row.
            If ImportIDSet.Count = 0 Then
                MsgBox("No Import Instances match criteria")
            End If

            Utils.transStart("Imports")

            Dim resStr As String = "Sending import instances to "
            ' The direction is taken from whichever control has focus when the dialog closes:
            ' cmdBack means background, and anything else means foreground.
            If tsm.ActiveControl.Equals(tsm.cmdBack) Then
                resStr = resStr & "BACKGROUND}"
            Else
                resStr = resStr & "FOREGROUND}"
            End If

            Dim impCnt As Integer = 0
            Dim changeCnt As Integer = 0
            Dim failCnt As Integer = 0

            For Each ImportID As ElementId In ImportIDSet
                Dim iImp As ImportInstance = MYactiveDoc.doc.GetElement(ImportID)
                ' The display name is the name of the instance's type element, found through
                ' ELEM_TYPE_PARAM.
                Dim name As String = (MYactiveDoc.doc.GetElement(iImp.Parameter(BuiltInParameter.ELEM_TYPE_PARAM).AsElementId).Name)

                ' Only view-specific imports are toggled; other instances get an IGNORING row and
                ' are not counted.
                If iImp.ViewSpecific Then
                    If tsm.ActiveControl.Equals(tsm.cmdBack) Then
                        ' A value of 1 means background, because this branch sets 1 and the
                        ' foreground branch sets 0; instances already at 1 get an Unchanged row.
                        If iImp.Parameter(BuiltInParameter.IMPORT_BACKGROUND).AsInteger = 0 Then

                            ' The import's workset and its owner view's workset must both be
                            ' editable; on failure the instance is counted in failCnt and skipped
                            ' before impCnt is incremented.
                            If Not Utils.getWSIsEditable(iImp.WorksetId, Nothing) Then
                                resStr = resStr & "Import Instance" & Utils.wrap(name) & " is not available to be editted. Owner is " & Utils.getWSOwnerbyId(iImp.WorksetId) & "}"
                                failCnt = failCnt + 1
                                Continue For
                            End If

                            Dim iView As View = MYactiveDoc.doc.GetElement(iImp.OwnerViewId)
                            If Not Utils.getWSIsEditable(iView.WorksetId, Nothing) Then
                                resStr = resStr & "View" & Utils.wrap(iView.Name) & " is not available to be editted. Owner is " & Utils.getWSOwnerbyId(iView.WorksetId) & "}"
                                failCnt = failCnt + 1
                                Continue For
                            End If

                            iImp.Parameter(BuiltInParameter.IMPORT_BACKGROUND).Set(1)
                            changeCnt = changeCnt + 1
                            resStr = resStr & "Processed{" & name & "{" & MYactiveDoc.doc.GetElement(iImp.OwnerViewId).Name & "}"

                        Else
                            resStr = resStr & "Unchanged{" & name & "{" & MYactiveDoc.doc.GetElement(iImp.OwnerViewId).Name & "}"
                        End If
                    Else
                        If iImp.Parameter(BuiltInParameter.IMPORT_BACKGROUND).AsInteger = 1 Then


                            If Not Utils.getWSIsEditable(iImp.WorksetId, Nothing) Then
                                resStr = resStr & "Import Instance" & Utils.wrap(name) & " is not available to be editted. Owner is " & Utils.getWSOwnerbyId(iImp.WorksetId) & "}"
                                failCnt = failCnt + 1
                                Continue For
                            End If

                            Dim iView As View = MYactiveDoc.doc.GetElement(iImp.OwnerViewId)
                            If Not Utils.getWSIsEditable(iView.WorksetId, Nothing) Then
                                resStr = resStr & "View" & Utils.wrap(iView.Name) & " is not available to be editted. Owner is " & Utils.getWSOwnerbyId(iView.WorksetId) & "}"
                                failCnt = failCnt + 1
                                Continue For
                            End If

                            iImp.Parameter(BuiltInParameter.IMPORT_BACKGROUND).Set(0)
                            changeCnt = changeCnt + 1
                            resStr = resStr & "Processed{" & name & "{" & MYactiveDoc.doc.GetElement(iImp.OwnerViewId).Name & "}"

                        Else
                            resStr = resStr & "Unchanged{" & name & "{" & MYactiveDoc.doc.GetElement(iImp.OwnerViewId).Name & "}"
                        End If
                    End If
                    ' impCnt counts changed and unchanged view-specific imports but not failures;
                    ' for example, one changed, one unchanged and one failed gives impCnt 2,
                    ' changeCnt 1 and failCnt 1.
                    impCnt = impCnt + 1
                Else
                    resStr = resStr & "IGNORING{" & name & "{Item is global}"
                End If
            Next

            ' "}}" ends the last row and adds an empty row before the summary; each count line is
            ' appended only when its count is above zero.
            If impCnt > 0 Then resStr = resStr & "}}Processed item count:{" & impCnt.ToString & "}"
            If changeCnt > 0 Then resStr = resStr & "Changed item count:{" & changeCnt.ToString & "}"
            If failCnt > 0 Then resStr = resStr & "FAILED item count:{" & failCnt.ToString & "}"
            ' A return value of 2 rolls back every parameter change made in this run; any other
            ' value commits them.
            If CDbl(CStr(Utils.advancedErrorlogbox(resStr, "Import Instance Results", "Apply", "{", "}", "Info{Item{View", False, "ORDER IMPORTS", False, 2, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False))) = 2 Then
                Utils.transRollBack(True)
                Exit Sub
            End If
            Utils.transStop()
        End If
    End Sub

End Class
