Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' Named Export to File: the export format is chosen, then the Export With Views dialog exports the
''' active view or the chosen views in it (an image export shows its own options dialog instead).
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class ImportExport
    Implements IExternalCommand

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Dim res As DialogResult
        Dim format As String = getUserInputDropDown("Named Export to File", "Export format", "DWG", res, , , , New List(Of String) From {"DWG", "DXF", "DGN", "DWF", "Image"})
        If res <> DialogResult.OK Then Return Result.Cancelled
        Dim data As ExportDataWithViews
        Select Case format
            Case "DXF" : data = New ExportDXFData(MYactiveDoc.doc)
            Case "DGN" : data = New ExportDGNData(MYactiveDoc.doc)
            Case "DWF" : data = New ExportDWFData(MYactiveDoc.doc)
            Case "Image" : data = New ExportDataWithViews(MYactiveDoc.doc, ExportFormat.Image)
            Case Else : data = New ExportDWGData(MYactiveDoc.doc)
        End Select
        ' The dialogs end the transaction as they close or switch views.
        transStart("Named Export", False)
        Using frm As New ExportWithViewsForm(data)
            If data.ExportFormat <> ExportFormat.Image Then frm.ShowDialog()
        End Using
        transStop(True, False, False)
        Return Result.Succeeded
    End Function
End Class
