Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' NWC Export: the active model is exported to a NavisWorks file named after the project, in the
''' folder chosen.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class NWCExport
    Implements IExternalCommand

    ''' <summary>
    ''' Exports the active document with default Navisworks options, naming the file from the
    ''' project path and placing it in whichever folder the user picks.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()
        Dim doc As Document = MYactiveDoc.doc
        Dim aborted As Boolean = False
        Dim folder As String = browseForFolder(getFileNameOrPath(doc.PathName, True, False), "Folder for the NWC file", aborted)
        ' Cancelling the folder dialog ends the command with Cancelled before anything is
        ' exported.
        If aborted Then Return Result.Cancelled
        Dim fileName As String = myValidFileName(getFileNameOrPath(getFullRevitProjectPath(doc), False, True), "-") & ".nwc"
        ' Export reports success as a Boolean; a False result falls through to the Failed path
        ' below.
        If doc.Export(folder, fileName, New NavisworksExportOptions) Then
            MsgBox("Exported " & addSlashtoFolder(folder) & fileName)
            Return Result.Succeeded
        End If
        ' With a Failed result, Revit shows this message to the user, so it names the full target
        ' path.
        message = "Unable to export " & addSlashtoFolder(folder) & fileName
        Return Result.Failed
    End Function
End Class
