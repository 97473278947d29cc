' A Revit external command that opens a keynote search. Execute stores the active UI document and
' sets the shared document globals from the command data, then runs the licence check. It then
' calls Utils.ArKeynoteFind with the default keynote path when that file exists, or with an empty
' string when it does not.
#Region "Imports"

Imports System.IO
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.DB.Lighting
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.ApplicationServices.Application
Imports System.Windows.Controls.RibbonTab
Imports System
Imports System.Runtime.InteropServices.Marshal

#End Region 'Imports

''' <summary>
''' With manual transaction mode Revit opens no transaction for this command, so any model change
''' must open its own.
''' </summary>
<Transaction(TransactionMode.Manual), Journaling(JournalingMode.NoCommandData)> _
Public Class keynote
    Implements IExternalCommand

    ''' <summary>
    ''' Reassigned on every Execute, so it tracks the document of the latest run.
    ''' </summary>
    Public Shared mdoc As UIDocument
    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared commandData As ExternalCommandData

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        Dim app As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim doc As Document = commandData.Application.ActiveUIDocument.Document
        mdoc = commandData.Application.ActiveUIDocument


        'globals
        Utils.myDocInit(commandData)

        timedLicenseCheck.regularCheckLicense()

        ' Nothing gives the enum's zero value, which Revit reads as Succeeded, and no path in this
        ' method changes it.
        Dim result As Result = Nothing

        Dim defaultkeynotepath As String = Utils.getKeyNotePath()

        ' A missing default file is passed on as an empty string rather than as a path that does
        ' not exist.
        If File.Exists(defaultkeynotepath) Then

            Utils.ArKeynoteFind(defaultkeynotepath)

        Else

            Utils.ArKeynoteFind("")

        End If

        Return result

    End Function

End Class
