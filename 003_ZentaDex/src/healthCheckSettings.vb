<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual), Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)> Public Class healthCheckSettings
    Implements Autodesk.Revit.UI.IExternalCommand


    Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        'displays the settings to edit or view 
        'make sure the setting in the file are current as several variables are loaded from there for processing but can be modified
        openFileInDefApp(healthCheck.ConfigFile, False, False)
        ' No document is changed and no transaction is opened, so the command always reports
        ' success.
        Return Autodesk.Revit.UI.Result.Succeeded


    End Function


End Class
