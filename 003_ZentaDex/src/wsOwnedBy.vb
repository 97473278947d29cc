Imports Autodesk
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection


''' <summary>
''' Serves as both command and application; OnStartup registers nothing.
''' </summary>
<Transaction(TransactionMode.Manual), Journaling(Attributes.JournalingMode.UsingCommandData)>
Public Class wsOwnedBy : Implements Autodesk.Revit.UI.IExternalCommand
    Implements Autodesk.Revit.UI.IExternalApplication

    ''' <summary>
    ''' Returning Succeeded reports to Revit that the application started without error; no ribbon
    ''' items or event handlers are set up here.
    ''' </summary>
    Public Function OnStartup(application As UIControlledApplication) As Result Implements IExternalApplication.OnStartup
        Return Result.Succeeded
    End Function

    Public Function OnShutdown(application As UIControlledApplication) As Result Implements IExternalApplication.OnShutdown

    End Function

    ''' <summary>
    ''' The command reads nothing from commandData, message or elements; all input comes from
    ''' interactive picks through Utils.pickAnElement.
    ''' </summary>
    Public Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        ' Loops until pickAnElement returns Nothing, and shows one message box per picked element.
        While True

            ' The prompt text goes to pickAnElement, with Nothing as its second argument.
            Dim sel = Utils.pickAnElement("Pick an element", Nothing)
            If sel Is Nothing Then Exit While

            ' MsgBox is modal, so each box must be closed before the next pick starts; its text
            ' comes from myWSElementInfo for the picked element.
            MsgBox(myWSElementInfo(sel))
        End While

    End Function

End Class
