' A Revit external command that lists every room in the active document in a dialog and then walks
' the rows the user selected. Execute stores the active UIDocument in the shared mdoc and runs the
' init and license steps before main, because main reads mdoc to build its collector. main gathers
' rooms with a RoomFilter, fills the form's list box with Number:Name entries, and acts only when
' the dialog returns OK.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
''' <summary>
''' With manual transaction mode Revit opens no transaction for this command.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class RenumRoomsBatch
  Implements Autodesk.Revit.UI.IExternalCommand

    Public Shared mdoc As UIDocument
    Public Shared app As Application
    Public Shared commandData As Autodesk.Revit.UI.ExternalCommandData
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result Implements IExternalCommand.Execute


        Dim app As Application = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()

        ' main always returns Nothing, and CStr turns that into an empty string for the log call.
        writelog(CStr(main()), "", False, False, False, False, False, False)
        transStop(True, False, False)
    End Function

    Public Function main()


        Dim roomfilter As New Autodesk.Revit.DB.Architecture.RoomFilter
        Dim roomcollector As New FilteredElementCollector(mdoc.Document)
        Dim allRooms As IList(Of Element) = roomcollector.WherePasses(roomfilter).ToElements
        ' With no rooms the user gets a message and the dialog is never built.
        If allRooms.Count = 0 Then
            MsgBox("No rooms found")
            Return Nothing
        End If

        Dim fr As New RenumRoomsBatchForm
        For Each r In allRooms
            Dim rm As Room = r
            fr.lbRms.Items.Add(rm.Number & ":" & rm.Name)
        Next
        fr.lbRms.ColumnWidth = "100,100"
        If System.Windows.Forms.DialogResult.OK = fr.ShowDialog Then


            ' Item indexes follow the order of allRooms, since the entries were added in
            ' collection order.
            For i = 0 To fr.lbRms.Items.Count - 1


                If fr.lbRms.GetSelected(i) Then
                    MsgBox(i)
                End If
            Next

        End If

        ' Disposed after ShowDialog on every path past the empty-room check, whatever the dialog
        ' result.
        fr.Dispose()
        Return Nothing

    End Function
End Class
