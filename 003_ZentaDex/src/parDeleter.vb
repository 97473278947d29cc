' Revit external command that deletes each project parameter whose name contains "zentadex", then
' shows a log of every deletion and failure. Command.batchMode is set to True for the whole run
' and back to False at the end.
Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes

<Autodesk.Revit.Attributes.Transaction(TransactionMode.Manual)> _
<Autodesk.Revit.Attributes.Journaling(JournalingMode.NoCommandData)>
Public Class parDeleter
    Implements IExternalCommand

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        myDocInit(commandData)
        Dim srt As String = ""
        Command.batchMode = True

        Dim qstr As String = Nothing
        Dim allProjPars As List(Of projParClass) = parameterRenamer.getProjPars(Nothing, "{", "}", qstr, "Project", Nothing)

        ' Every deletion in the loop happens between this transStart and the transStop below,
        ' under the one transaction name.
        transStart("ZentaDexParameterDeleter", False)
        For Each prj In allProjPars
            ' The match ignores case and can fall anywhere in the name, so "MyZentaDexWidth" is
            ' deleted too.
            If prj.Name.ToLower.Contains("zentadex") Then
                If deleteParameter(prj.Definition, False) Then
                    ' Each log entry puts the parameter name between braces, the same "{" and "}"
                    ' delimiters passed to advancedErrorlogbox below. Entries are joined with no
                    ' separator.
                    srt = srt & "Deleted ZentaDex parameter{" & prj.Name & "}"
                Else
                    srt = srt & "Deletion FAILED for ZentaDex parameter{" & prj.Name & "}"
                End If
            End If
        Next
        transStop(True, False, False)
        ' The log box is shown only after transStop, so it reports the whole batch at once.
        advancedErrorlogbox(srt, "Log", "OK", "{", "}", "Operation{Parameter", False, "ZENTADEX PARAMETER DELETER", False, 1.0, 0, 0, Nothing, False, True, Nothing, True, True, True, "", False, False, Nothing, False, Nothing, False)
        Command.batchMode = False
    End Function
End Class
