''' <summary>
''' Revit external command that opens a modeless form, together with the external-event handler and
''' request holder that go with it. A string stored with request.make is shown by
''' RequestHandler.Execute when Revit runs the event, and Command.WakeFormUp is called after it.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual), Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
Public Class modelessID
    Implements Autodesk.Revit.UI.IExternalCommand

    Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData,
    ByRef message As String,
    ByVal elements As Autodesk.Revit.DB.ElementSet) _
    As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Try
            Call Command.showform(commandData.Application)
            Return Autodesk.Revit.UI.Result.Succeeded
        Catch e As Exception
            ' Revit shows the text passed back through this ByRef parameter when the command
            ' returns Failed.
            message = e.Message
            Return Autodesk.Revit.UI.Result.Failed
        End Try
    End Function
End Class

Public Class RequestHandler
    Implements Autodesk.Revit.UI.IExternalEventHandler

    ' The value of the latest request made by the modeless form 
    Private m_request As New request
    Public ReadOnly Property Request() As request
        Get
            Return m_request
        End Get
    End Property

    Public Sub Execute(ByVal app As Autodesk.Revit.UI.UIApplication) _
      Implements Autodesk.Revit.UI.IExternalEventHandler.Execute
 
        Try
            MsgBox(Request.Take())
        Finally
            ' Placed in Finally, so the form is woken even if the message box throws.
            Call Command.WakeFormUp
        End Try
    End Sub 'Execute

  Public Function GetName() As String Implements Autodesk.Revit.UI.IExternalEventHandler.GetName
        Return "ZentaDex ID request Handler"
End Function 'GetName
End Class

Public Class request
    Private m_request As String = "mystring"
    Public Function Take() As String
        ' Exchanges the field with its own value, so it returns the string and leaves it in place;
        ' later calls return it again until make replaces it.
        Return System.Threading.Interlocked.Exchange(m_request, m_request)
    End Function
    Public Sub make(ByVal request As String)
        Me.m_request = request
        System.Threading.Interlocked.Exchange(m_request, m_request)
    End Sub
End Class
