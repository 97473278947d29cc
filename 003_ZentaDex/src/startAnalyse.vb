' Revit external command that stores the current application and document handles, runs a license
' check, then starts an analysis program from the install folder without waiting for it and brings
' its window to the front.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Forms = System.Windows.Forms
Imports System.Environment

<TransactionAttribute(TransactionMode.Manual)>
<JournalingAttribute(JournalingMode.NoCommandData)>
Public Class startAnalyse
    Implements IExternalCommand

    ''' <summary>
    ''' Shared so code outside this command can reach the handles captured by the latest Execute
    ''' call.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        app = commandData.Application.Application
        mdoc = commandData.Application.ActiveUIDocument
        myDocInit(commandData)

        timedLicenseCheck.regularCheckLicense()

        Dim t As String = arInstall & "BelnoRio-Analyse.exe"
        If Not String.IsNullOrWhiteSpace(timeFilePath) Then
            ' Wait is False, so this command returns while the tool keeps running.
            Shell(t & " /1""" & timeFilePath & """", AppWinStyle.NormalFocus, False)
        Else
            Shell(t, AppWinStyle.NormalFocus, False)
        End If
        ' Finds the launched window using the executable name taken from the full path in t.
        windowToFront(getFileNameOrPath(t, False, False), Nothing)
        Return Nothing
    End Function

End Class
