' Revit command that sets up the shared document helpers, checks the licence and opens the
' list-imports form through Command.showlistimportsform; any exception is sent back to Revit as a
' Failed result whose message holds the error text and stack trace. listimportsRequest holds one
' request string that make stores and Take reads back.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB

<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
Public Class modalListImportsForm
    Implements Autodesk.Revit.UI.IExternalCommand

    Function Execute(commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        Utils.myDocInit(commandData)

        timedLicenseCheck.regularCheckLicense()         'regular license check

        ' Exceptions thrown while opening the form are caught here, so Revit receives Failed with
        ' details instead of an unhandled error.
        Try
            Command.showlistimportsform(commandData.Application)
            Return Autodesk.Revit.UI.Result.Succeeded
        Catch ex As Exception
            message = ex.Message + vbCrLf + ex.StackTrace
            Return Autodesk.Revit.UI.Result.Failed
        End Try

    End Function

End Class

Public Class listimportsRequest
    ''' <summary>
    ''' This value is returned until make is first called.
    ''' </summary>
    Private m_listimportsRequest As String = "mystring"
    Public Function Take() As String
        ' The field is exchanged with its own value, so Take returns the current request without
        ' clearing it, and repeated calls return the same string.
        Return Threading.Interlocked.Exchange(m_listimportsRequest, m_listimportsRequest)
    End Function

    Public Sub make(ByVal listimportsRequest As String)
        m_listimportsRequest = listimportsRequest
        Threading.Interlocked.Exchange(m_listimportsRequest, m_listimportsRequest)
    End Sub
End Class
