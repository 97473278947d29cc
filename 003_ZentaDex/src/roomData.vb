' Revit external command that stores its command data and application in shared fields,
' initializes the document helper, runs a license check, calls main, then calls Utils.transStop
' and reports success. Shared fields keep their values across runs within one Revit session.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports System
Imports Autodesk.Revit.ApplicationServices

<TransactionAttribute(TransactionMode.Manual),
 JournalingAttribute(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Partial Class roomData
    Implements IExternalCommand

    Public Shared app As Autodesk.Revit.ApplicationServices.Application
    Public Shared m_commandData As ExternalCommandData
    Public Shared cnt As Integer = 0
    Public Shared templateRDSfile As String
    Public Shared tickedCats As String
    Public Shared extraFamParDefault As String = "ExtraRoomFamilies_ZentaDex"
    ''' <summary>
    ''' Starts equal to extraFamParDefault, so the default stays available if this is changed.
    ''' </summary>
    Public Shared extraFamPar As String = "ExtraRoomFamilies_ZentaDex"
    Public Shared extrasfile As String = "extrafamilies.xlsx"
    Public Shared activedocument As Microsoft.Office.Interop.Word.Document
    Public Shared selectedRoomPars() As String
    Public Shared gridFam As String = "Grid_ZentaDex"
    Public Shared lohFam As String = "loh_ZentaDex"
    ''' <summary>
    ''' Declared with upper bound 6, so it holds seven values, indices 0 through 6.
    ''' </summary>
    Public Shared annCrop(6) As Double
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        ' Both fields are set before myDocInit and main run, so those calls see this invocation's
        ' data.
        m_commandData = commandData
        app = commandData.Application.Application
        Utils.myDocInit(commandData)
        timedLicenseCheck.regularCheckLicense()

        main()
        ' Skipped if main throws, in which case the exception reaches Revit instead of
        ' Result.Succeeded.
        Utils.transStop(True, False, False)
        Return Result.Succeeded
    End Function

End Class
